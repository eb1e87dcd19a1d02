' Holds one C010 record: a fixed REG code, three text fields, and the list of RegC100 documents
' grouped under it. Callers add RegC100 objects to C100 in the order they should be kept, and the
' class does no sorting or checking of its own.
Imports PisCofins.PisCofins.Utils

Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC010
    Public ReadOnly Property REG() As String
        Get
            Return "C010"
        End Get
    End Property
    Private privateCNPJ As String
    Public Property CNPJ() As String
        Set(ByVal value As String)
            privateCNPJ = value
        End Set
        Get
            Return privateCNPJ
        End Get
    End Property
    Private privateIND_ESCRI As String
    Public Property IND_ESCRI() As String
        Set(ByVal value As String)
            privateIND_ESCRI = value
        End Set
        Get
            Return privateIND_ESCRI
        End Get
    End Property

    Private privateCOD_FILIAL As String
    Public Property COD_FILIAL() As String
        Set(ByVal value As String)
            privateCOD_FILIAL = value
        End Set
        Get
            Return privateCOD_FILIAL
        End Get
    End Property

    ''' <summary>
    ''' The list is created with each instance, so Add works right away. The setter replaces it with
    ''' whatever is passed, including Nothing, and after that an Add through the getter throws
    ''' NullReferenceException.
    ''' </summary>
    Private privateC100 As New System.Collections.Generic.List(Of RegC100)
    Public Property C100() As System.Collections.Generic.List(Of RegC100)
        Set(ByVal value As System.Collections.Generic.List(Of RegC100))
            privateC100 = value
        End Set
        Get
            Return privateC100
        End Get
    End Property

End Class
End Namespace
