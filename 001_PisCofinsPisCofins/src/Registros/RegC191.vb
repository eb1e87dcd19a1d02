' Holds one C191 detail record, a PIS line that RegC190 keeps in its C191 list, plus the
' participant's CNPJ_CPF_PART. Every field, amounts included, is stored as text exactly as
' assigned. Each getter assigns its field to the property name, which becomes the returned value
' when Get ends.
Namespace Registros
<ComClass()>
Public Class RegC191

    ''' <summary>
    ''' Fixed record type with no setter, so every instance reports C191.
    ''' </summary>
    Public ReadOnly Property REG As String
        Get
            REG = "C191"
        End Get
    End Property

    ''' <summary>
    ''' Held as text, so any leading zeros are kept. Nothing checks its length or its digits.
    ''' </summary>
    Private privateCNPJ_CPF_PART As String
    Public Property CNPJ_CPF_PART As String
        Get
            CNPJ_CPF_PART = privateCNPJ_CPF_PART
        End Get

        Set(ByVal Value As String)
            privateCNPJ_CPF_PART = Value
        End Set
    End Property

    Private privateCST_PIS As String
    Public Property CST_PIS As String
        Get
            CST_PIS = privateCST_PIS
        End Get

        Set(ByVal Value As String)
            privateCST_PIS = Value
        End Set
    End Property

    Private privateCFOP As String
    Public Property CFOP As String
        Get
            CFOP = privateCFOP
        End Get

        Set(ByVal Value As String)
            privateCFOP = Value
        End Set
    End Property

    ''' <summary>
    ''' This is text, not Decimal as in RegC181. RegC190.TotItem converts it when adding, so a value
    ''' that is not a number makes that total fail.
    ''' </summary>
    Private privateVL_ITEM As String
    Public Property VL_ITEM As String
        Get
            VL_ITEM = privateVL_ITEM
        End Get

        Set(ByVal Value As String)
            privateVL_ITEM = Value
        End Set
    End Property

    Private privateVL_DESC As String
    Public Property VL_DESC As String
        Get
            VL_DESC = privateVL_DESC
        End Get

        Set(ByVal Value As String)
            privateVL_DESC = Value
        End Set
    End Property

    Private privateVL_BC_PIS As String
    Public Property VL_BC_PIS As String
        Get
            VL_BC_PIS = privateVL_BC_PIS
        End Get

        Set(ByVal Value As String)
            privateVL_BC_PIS = Value
        End Set
    End Property

    Private privateALIQ_PIS As String
    Public Property ALIQ_PIS As String
        Get
            ALIQ_PIS = privateALIQ_PIS
        End Get

        Set(ByVal Value As String)
            privateALIQ_PIS = Value
        End Set
    End Property

    ''' <summary>
    ''' The quantity-based base and rate sit beside VL_BC_PIS and ALIQ_PIS with no link between
    ''' them. All four are set independently.
    ''' </summary>
    Private privateQUANT_BC_PIS As String
    Public Property QUANT_BC_PIS As String
        Get
            QUANT_BC_PIS = privateQUANT_BC_PIS
        End Get

        Set(ByVal Value As String)
            privateQUANT_BC_PIS = Value
        End Set
    End Property

    Private privateALIQ_PIS_QUANT As String
    Public Property ALIQ_PIS_QUANT As String
        Get
            ALIQ_PIS_QUANT = privateALIQ_PIS_QUANT
        End Get

        Set(ByVal Value As String)
            privateALIQ_PIS_QUANT = Value
        End Set
    End Property

    Private privateVL_PIS As String
    Public Property VL_PIS As String
        Get
            VL_PIS = privateVL_PIS
        End Get

        Set(ByVal Value As String)
            privateVL_PIS = Value
        End Set
    End Property

    ''' <summary>
    ''' COD_CTA, like every field here, stays Nothing until set.
    ''' </summary>
    Private privateCOD_CTA As String
    Public Property COD_CTA As String
        Get
            COD_CTA = privateCOD_CTA
        End Get

        Set(ByVal Value As String)
            privateCOD_CTA = Value
        End Set
    End Property

End Class
End Namespace
