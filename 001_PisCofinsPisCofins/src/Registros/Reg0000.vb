Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class Reg0000
    Public ReadOnly Property REG As String
        Get
            Return "0000"
        End Get
    End Property

    Public Property COD_VER As String
    Public Property TIPO_ESCRIT As String
    Public Property IND_SIT_ESP As String
    Public Property NUM_REC_ANTERIOR As String
    Public Property DT_INI As String
    Public Property DT_FIN As String
    Public Property NOME As String
    Public Property CNPJ As String
    Public Property UF As String
    Public Property COD_MUN As String
    Public Property SUFRAMA As String
    Public Property IND_NAT_PJ As String

    '"01" Pessoa jurídica em geral
    '"02" Sociedade cooperativa
    '"03" Entidade sujeita ao PIS/Pasep exclusivamente com base na Folha de Salários
    '"04" Pessoa jurídica de direito privado sem fins lucrativos que não apura a Cofins
    '"05" Incorporadora
    Public Property IND_ATIV As String
    '"0" Industrial ou equiparado a industrial
    '"1" Prestador de serviço
    '"2" Atividade de comércio
    '"3" Atividade imobiliária
    '"4" Atividade de construção
    '"9" Outros.

End Class

End Namespace
