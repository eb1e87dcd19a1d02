' Defines COM-visible record classes, each pairing a read-only REG code that always returns the
' same constant with settable string fields. RegA100 is the only class here that owns child
' records: a list of RegA170 that its constructor creates empty. The other classes are flat.
Namespace Registros
<ComClass()>
Public Class RegA001
    Public ReadOnly Property REG As String
        Get
            Return "A001"
        End Get
    End Property
    Public Property IND_MOV As String
End Class

<ComClass()>
Public Class RegA010

    Public ReadOnly Property REG As String
        Get
            Return "A010"
        End Get
    End Property
    Public Property CNPJ As String
End Class

<ComClass()>
Public Class RegA100
    Public Property CodNf As String
    Public Property COD_FILIAL As String
    Public ReadOnly Property REG As String
        Get
            Return "A100"
        End Get
    End Property
    Public Property IND_OPER As String
    Public Property IND_EMIT As String
    Public Property COD_PART As String
    Public Property COD_MOD As String
    Public Property COD_SIT As String
    Public Property SER As String
    Public Property SUBSER As String
    Public Property NUM_DOC As String
    Public Property CHV_NFSE As String
    Public Property DT_DOC As String
    Public Property DT_EXE_SERV As String
    ''' <summary>
    ''' Amounts such as VL_DOC are plain strings, so this class neither parses nor checks them.
    ''' </summary>
    Public Property VL_DOC As String
    Public Property IND_PGTO As String
    Public Property VL_DESC As String
    Public Property VL_BC_PIS As String
    Public Property VL_PIS As String
    Public Property VL_BC_COFINS As String
    Public Property VL_COFINS As String
    Public Property VL_PIS_RET As String
    Public Property VL_COFINS_RET As String
    Public Property VL_ISS As String
    ''' <summary>
    ''' The setter is public, so a caller can replace or clear the list that the constructor
    ''' creates.
    ''' </summary>
    Public Property A170 As List(Of RegA170)
    ''' <summary>
    ''' Creating the list here lets callers add A170 children right after construction without a
    ''' null check.
    ''' </summary>
    Sub New()
        A170 = New List(Of RegA170)
    End Sub
End Class

<ComClass()>
Public Class RegA110
    Public ReadOnly Property REG As String
        Get
            Return "A110"
        End Get
    End Property
    Public Property COD_INF As String
    Public Property TXT_COMPL As String
End Class

<ComClass()>
Public Class RegA111
    Public ReadOnly Property REG As String
        Get
            Return "A111"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property IND_PROC As String
End Class
End Namespace
