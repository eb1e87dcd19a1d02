Option Explicit On
Option Strict On
Namespace Registros
''' <summary>
''' 	<para>
''' REGISTRO F150: CRÉDITO SOBRE ESTOQUES EM 31 DE DEZEMBRO DE 2014 CORRESPONDENTE À ALÍQUOTA MAJORADA.
'''  Este registro deve ser preenchido para cada código de item constante no bloco 0200 mantido em estoque 
''' em 31 de dezembro de 2014, cujos bens tenham sido adquiridos ou produzidos durante o ano de 2014, 
''' com inclusão dos créditos apurados em virtude da majoração de alíquotas promovida pelo Decreto nº 8.426/2015.
''' </para>
''' </summary>
    <ComClass()>
    Public Class RegF150
        ''' <summary>
        ''' Tipo do Registro
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                ' This is a read-only literal, so the record type code is fixed to this class.
                Return "F150"
            End Get
        End Property
        Public Property NAT_BC_CRED() As String
        ''' <summary>
        ''' Amounts are plain strings. Nothing here ties VL_BC_EST or VL_BC_MEN_EST to VL_TOT_EST,
        ''' so keeping them consistent is the caller's job.
        ''' </summary>
        Public Property VL_TOT_EST() As String
        Public Property EST_IMP() As String
        Public Property VL_BC_EST() As String
        Public Property VL_BC_MEN_EST() As String
        Public Property CST_PIS() As String
        Public Property VL_BC_PIS() As String
        Public Property ALIQ_PIS() As String
        ''' <summary>
        ''' Credit values are set directly and are not computed from base and rate.
        ''' </summary>
        Public Property VL_CRED_PIS() As String
        Public Property CST_COFINS() As String
        Public Property VL_BC_COFINS() As String
        Public Property ALIQ_COFINS() As String
        Public Property VL_CRED_COFINS() As String
        Public Property DESC_EST() As String
        Public Property COD_CTA() As String
    End Class
End Namespace
