' Holds one M800 record, with its RegM810 children kept in the M810 list; REG is fixed.
Option Explicit On
Option Strict On

Namespace Registros


    <Microsoft.VisualBasic.ComClass()> _
    Public Class RegM800

        Public ReadOnly Property REG() As String
            Get
                REG = "M800"
            End Get
        End Property

        Public Property CST_COFINS() As String

        Public Property VL_TOT_REC() As String

        Public Property COD_CTA() As String

        Public Property DESC_COMPL() As String

        Public Property COD_FILIAL() As String

        ''' <summary>
        ''' Starts as Nothing, so a caller must assign a list before adding RegM810 entries.
        ''' </summary>
        Public Property M810() As List(Of RegM810)

    End Class

End Namespace
