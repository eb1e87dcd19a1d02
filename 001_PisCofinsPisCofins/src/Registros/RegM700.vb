' Holds one M700 record: REG always returns "M700", and seven string properties carry values that
' a caller fills in.
Option Explicit On
Option Strict On

Namespace Registros

    <Microsoft.VisualBasic.ComClass()> _
    Public Class RegM700

        Public ReadOnly Property REG() As String
            Get
                REG = "M700"
            End Get
        End Property

        Public Property COD_CONT() As String

        Public Property VL_CONT_APUR_DIFER() As String

        Public Property NAT_CRED_DESC() As String

        Public Property VL_CRED_DESC_DIFER() As String


        Public Property VL_CONT_DIFER_ANT() As String


        ''' <summary>
        ''' Kept as text, as is DT_RECEB, so no period or date format is enforced here.
        ''' </summary>
        Public Property PER_APUR() As String


        Public Property DT_RECEB() As String

    End Class

End Namespace
