Option Explicit On
Option Strict On
Namespace Registros
''' <summary>
''' 	<para>
''' REGISTRO F130: AQUISIÇÕES DE BENS INCORPORADOS AO ATIVO IMOBILIZADO
'''  Este registro deve ser apresentado para cada bem individualizado, relativo ao crédito originado 
''' de bens incorporados ao ativo
''' imobilizado adquiridos por empresas dos setores de produção ou extração de produtos de origem animal 
''' classificados nos códigos 0502.10, 0502.90, 1513.29; 1902.11; 1902.19; 2001.90;  
''' de origem vegetal classificados nos códigos 0801.11, 0801.19; e produção de biodiesel classificados no código 1516.20;  
''' a alíquota zero, sujeitos à substituição tributária, isentos ou não alcançados pela 
''' contribuição, e calculados conforme apuração do PIS/PASEP e da COFINS no regime não cumulativo.
'''  Deve ser apresentado um registro para cada item de documento fiscal, apresentado no registro C170, 
''' desde que o mesmo seja relativo a uma das hipóteses estabelecidas neste registro.
''' Serão idênticos para o PIS/PASEP e para a COFINS os seguintes campos: NAT_BC_CRED; 
''' IND_ORIG_CRED e VL_BC_CRED.
''' </para>
''' </summary>
    <ComClass()>
    Public Class RegF130
        ''' <summary>
        ''' Tipo do Registro
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                ' The literal is the record type code. The property is read-only, so every
                ' instance always reports F130 whatever the other fields hold.
                Return "F130"
            End Get
        End Property
        ''' <summary>
        ''' One field serves both PIS and COFINS, so there is no per-contribution copy to keep in
        ''' step.
        ''' </summary>
        Public Property NAT_BC_CRED() As String
        Public Property IDENT_BEM_IMOB() As String
        Public Property IND_ORIG_CRED() As String
        Public Property IND_UTIL_BEM_IMOB() As String
        Public Property MES_OPER_AQUIS() As String
        ''' <summary>
        ''' Every value is stored as text with no parsing or range check, so format and consistency
        ''' between amounts rest with the caller. An unset property stays Nothing.
        ''' </summary>
        Public Property VL_OPER_AQUIS() As String
        Public Property PARC_OPER_NAO_BC_CRED() As String
        Public Property VL_BC_CRED() As String
        Public Property IND_NR_PARC() As String
        Public Property CST_PIS() As String
        Public Property VL_BC_PIS() As String
        Public Property ALIQ_PIS() As String
        Public Property VL_PIS() As String
        Public Property CST_COFINS() As String
        Public Property VL_BC_COFINS() As String
        Public Property ALIQ_COFINS() As String
        Public Property VL_COFINS() As String
        Public Property COD_CTA() As String
        Public Property COD_CCUS() As String
        Public Property DESC_BEM_IMOB() As String
    End Class
End Namespace
