' Defines plain record classes, one per register code, each pairing a fixed read-only REG code
' with settable string fields. No class holds logic or shared state, and no call order is
' required. Values are kept exactly as assigned, with no parsing or validation, so amounts, rates,
' dates and identifiers all travel as text. The ComClass attribute exposes each class and its
' public members to COM callers as well as to .NET code.
Namespace Registros

#Region "RegF200"
<ComClass()>
Public Class RegF205
    ''' <summary>
    ''' REG has only a getter returning a constant, so every instance reports the same code and
    ''' callers cannot change it; each class below follows this pattern with its own code.
    ''' </summary>
    Public ReadOnly Property REG As String
        Get
            Return "F205"
        End Get
    End Property
    ''' <summary>
    ''' Amounts are Strings, so number format and rounding depend on whoever fills or reads them; an
    ''' unset property stays Nothing.
    ''' </summary>
    Public Property VL_CUS_INC_ACUM_ANT As String
    Public Property VL_CUS_INC_PER_ESC As String
    Public Property VL_CUS_INC_ACUM As String
    Public Property VL_EXC_BC_CUS_INC_ACUM As String
    Public Property VL_BC_CUS_INC As String
    Public Property CST_PIS As String
    ''' <summary>
    ''' The rate is text and nothing here multiplies it by VL_BC_CUS_INC, so agreement with the
    ''' credit values is not checked.
    ''' </summary>
    Public Property ALIQ_PIS As String
    Public Property VL_CRED_PIS_ACUM As String
    Public Property VL_CRED_PIS_DESC_ANT As String
    Public Property VL_CRED_PIS_DESC As String
    Public Property VL_CRED_PIS_DESC_FUT As String
    Public Property CST_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property VL_CRED_COFINS_ACUM As String
    Public Property VL_CRED_COFINS_DESC_ANT As String
    Public Property VL_CRED_COFINS_DESC As String
    Public Property VL_CRED_COFINS_DESC_FUT As String
End Class
<ComClass()>
Public Class RegF210
    Public ReadOnly Property REG As String
        Get
            Return "F210"
        End Get
    End Property
    Public Property VL_CUS_ORC As String
    Public Property VL_EXC As String
    Public Property VL_CUS_ORC_AJU As String
    Public Property VL_BC_CRED As String
    Public Property CST_PIS As String
    Public Property ALIQ_PIS As String
    Public Property VL_CRED_PIS_UTIL As String
    Public Property CST_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property VL_CRED_COFINS_UTIL As String

End Class
<ComClass()>
Public Class RegF211
    Public ReadOnly Property REG As String
        Get
            Return "F211"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property IND_PROC As String

End Class

#End Region

#Region "RegF500"

#End Region

#Region "RegF600"
<ComClass()>
Public Class RegF600
    Public ReadOnly Property REG As String
        Get
            Return "F600"
        End Get
    End Property
    Public Property IND_NAT_RET As String
    ''' <summary>
    ''' DT_RET keeps whatever date text the caller assigns.
    ''' </summary>
    Public Property DT_RET As String
    Public Property VL_BC_RET As String
    Public Property VL_RET As String
    Public Property COD_REC As String
    Public Property IND_NAT_REC As String
    Public Property CNPJ As String
    Public Property VL_RET_PIS As String
    Public Property VL_RET_COFINS As String
    Public Property IND_DEC As String
End Class
#End Region

#Region "RegF700"
<ComClass()>
Public Class RegF700
    Public ReadOnly Property REG As String
        Get
            Return "F700"
        End Get
    End Property
    Public Property IND_ORI_DED As String
    Public Property IND_NAT_DED As String
    Public Property VL_DED_PIS As String
    Public Property VL_DED_COFINS As String
    Public Property VL_BC_OPER As String
    Public Property CNPJ As String
    Public Property INF_COMP As String
End Class
#End Region

#Region "RegF800"
<ComClass()>
Public Class RegF800
    Public ReadOnly Property REG As String
        Get
            Return "F800"
        End Get
    End Property
    Public Property IND_NAT_EVEN As String
    Public Property DT_EVEN As String
    Public Property CNPJ_SUCED As String
    Public Property PA_CONT_CRED As String
    Public Property COD_CRED As String
    Public Property VL_CRED_PIS As String
    Public Property VL_CRED_COFINS As String
    Public Property PER_CRED_CIS As String

End Class
#End Region

#Region "RegF990"
<ComClass()>
Public Class RegF990
    Public ReadOnly Property REG As String
        Get
            Return "F990"
        End Get
    End Property
    ''' <summary>
    ''' QTD_LIN_F is a plain settable string; nothing in this class counts lines, so the caller must
    ''' supply the value.
    ''' </summary>
    Public Property QTD_LIN_F As String
End Class
#End Region

#Region "RegM001"
<ComClass()>
Public Class RegM001
    Public ReadOnly Property REG As String
        Get
            Return "M001"
        End Get
    End Property
    ''' <summary>
    ''' IND_MOV accepts any text; no set of allowed values is enforced.
    ''' </summary>
    Public Property IND_MOV As String

End Class
#End Region


End Namespace
