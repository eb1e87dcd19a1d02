' Holds one record with code "1620": four string properties and a fixed code, with no validation.
Namespace Registros
<ComClass()>
Public Class Reg1620

#Region " Propriedades "

    Public ReadOnly Property REG() As String
        Get
            Return "1620"
        End Get
    End Property
    Public Property PER_APU_CRED As String
    Public Property ORIG_CRED As String
    Public Property COD_CRED As String
    Public Property VL_CRED As String
#End Region


End Class
End Namespace
