' Holds one M620 record: REG is fixed at "M620", and the six other properties are unchecked
' strings set by callers.
Option Explicit On
Option Strict On

Namespace Registros

    <Microsoft.VisualBasic.ComClass()> _
    Public Class RegM620

        Public ReadOnly Property REG() As String
            Get
                REG = "M620"
            End Get
        End Property

        Public Property IND_AJ() As String

        Public Property VL_AJ() As String

        Public Property COD_AJ() As String

        Public Property NUM_DOC() As String

        Public Property DESCR_AJ() As String

        ''' <summary>
        ''' Kept as plain text, so no date parsing happens here.
        ''' </summary>
        Public Property DT_REF() As String

    End Class

End Namespace
