' Holds one record with code "1610" as string properties with no logic. Properties that are never
' set remain Nothing rather than empty strings.
Namespace Registros
<ComClass()>
Public Class Reg1610

#Region " Propriedades "

    ''' <summary>
    ''' The property is read-only, so no instance can change its code.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "1610"
        End Get
    End Property
    Public Property CNPJ As String
    Public Property CST_COFINS As String
    Public Property COD_PART As String
    Public Property DT_OPER As String
    Public Property VL_OPER As String
    Public Property VL_BC_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property VL_COFINS As String
    Public Property COD_CTA As String
    Public Property DESC_COMPL As String
#End Region


End Class
End Namespace
