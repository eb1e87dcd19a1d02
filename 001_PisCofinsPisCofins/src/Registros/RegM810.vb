' Holds one M810 record, the child type listed under RegM800.M810; REG is fixed, and the other
' values are strings set by callers.
Option Explicit On
Option Strict On

Namespace Registros


    <Microsoft.VisualBasic.ComClass()> _
    Public Class RegM810

        Public ReadOnly Property REG() As String
            Get
                REG = "M810"

            End Get
        End Property

        Public Property NAT_REC() As String

        Public Property VL_REC() As String

        Public Property COD_CTA() As String

        Public Property DESC_COMPL() As String

        Public Property COD_FILIAL() As String


    End Class

End Namespace
