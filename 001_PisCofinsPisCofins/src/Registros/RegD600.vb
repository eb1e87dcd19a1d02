' COM-visible standalone record whose read-only REG always returns D600. Unlike RegD500 it owns no
' child lists and declares no constructor, so Visual Basic's implicit parameterless one allows COM
' creation.
Namespace Registros

    <ComClass()>
    Public Class RegD600

        Public ReadOnly Property REG() As String
            Get
                REG = "D600"
            End Get
        End Property

        Public Property COD_MOD() As String
        Public Property COD_MUN() As String
        Public Property SER() As String
        Public Property SUBSER() As String
        Public Property IND_REC() As String
        Public Property QTD_CONS() As String
        ''' <summary>
        ''' The two dates are separate strings; nothing checks that the start precedes the end or
        ''' that QTD_CONS is numeric.
        ''' </summary>
        Public Property DT_DOC_INI() As String
        Public Property DT_DOC_FIN() As String
        Public Property VL_DOC() As String
        Public Property VL_DESC() As String
        Public Property VL_SERV() As String
        Public Property VL_SERV_NT() As String
        Public Property VL_TERC() As String
        Public Property VL_DA() As String
        Public Property VL_BC_ICMS() As String
        Public Property VL_ICMS() As String
        Public Property VL_PIS() As String
        Public Property VL_COFINS() As String

    End Class
End Namespace
