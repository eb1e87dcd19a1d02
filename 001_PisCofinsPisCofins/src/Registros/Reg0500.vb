' Models a COM-visible record with fixed REG "0500" and eight settable string properties that can
' be assigned independently, in any order.
Namespace Registros
<ComClass()> _
Public Class Reg0500

    Public ReadOnly Property REG As String
        Get
            REG = "0500"
        End Get
    End Property
    ''' <summary>
    ''' Dates, levels and codes are raw strings, so nothing is parsed or validated and callers
    ''' supply already formatted text.
    ''' </summary>
    Public Property DT_ALT As String
    Public Property COD_NAT_CC As String
    Public Property IND_CTA As String
    Public Property NIVEL As String
    Public Property COD_CTA As String
    Public Property NOME_CTA As String
    Public Property COD_CTA_REF As String
    Public Property CNPJ_EST As String
End Class
End Namespace
