Option Explicit On
Option Strict On
Namespace Registros
''' <summary>
''' 	<para>
''' REGISTRO F200: OPERAÇÃO DE ALIENAÇÃO DE BENS IMÓVEIS (ATIVIDADE DE INCORPORAÇÃO IMOBILIÁRIA)
'''  Este registro deve ser preenchido quando as alienações de bens imóveis ocorrerem durante o período de apresentação da 
''' escrituração e estiver sujeito à incidência das contribuições sociais na sistemática do regime de caixa 
''' (Medida Provisória nº 2.113-32/2001).
''' O FATO GERADOR dever ser informado por registro.
'''  Para identificação dos encargos mensais, prestações diversas ou quaisquer fatores que impliquem em 
''' modificação no valor originário da venda, devem ser apresentados os registros F510 (PIS/PASEP) e F550 
''' (COFINS).
'''  Este registro deve ser utilizado para as empresas do ramo imobiliário, incorporadoras (incorporações, 
''' loteamento e empreendimento).
''' </para>
''' </summary>
    <ComClass()>
    Public Class RegF200
        ''' <summary>
        ''' Tipo do Registro
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                ' This is a read-only literal, so instances cannot carry another type code.
                Return "F200"
            End Get
        End Property
        Public Property IND_OPER() As String
        Public Property UNID_IMOB() As String
        Public Property IDENT_EMP() As String
        Public Property DESC_UNID_IMOB() As String
        Public Property NUM_CONT() As String
        ''' <summary>
        ''' A single string holds the buyer's identifier, and no length or check-digit validation is
        ''' done here.
        ''' </summary>
        Public Property CPF_CNPJ_ADQU() As String
        ''' <summary>
        ''' Dates and amounts are kept as text without parsing, so the caller supplies them already
        ''' formatted.
        ''' </summary>
        Public Property DT_OPER() As String
        Public Property VL_TOT_VEND() As String
        ''' <summary>
        ''' VL_REC_ACUM and VL_TOT_REC are independent fields, and nothing here sums them or checks
        ''' them against VL_TOT_VEND.
        ''' </summary>
        Public Property VL_REC_ACUM() As String
        Public Property VL_TOT_REC() As String
        Public Property CST_PIS() As String
        Public Property VL_BC_PIS() As String
        Public Property ALIQ_PIS() As String
        ''' <summary>
        ''' PIS and COFINS values are not derived from base and rate in this class.
        ''' </summary>
        Public Property VL_PIS() As String
        Public Property CST_COFINS() As String
        Public Property VL_BC_COFINS() As String
        Public Property ALIQ_COFINS() As String
        Public Property VL_COFINS() As String
        Public Property PERC_REC_RECEB() As String
        Public Property IND_NAT_EMP() As String
        Public Property INF_COMP() As String
    End Class
End Namespace
