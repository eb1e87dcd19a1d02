' Holds one record of fifteen string fields and a fixed tag, with no child list and no computation
' between fields. Each property stores the assigned string unchanged and returns it as stored, so
' unset fields read as Nothing and non-numeric text in a value field is kept as is. Instances
' reach a parent by being placed in RegM600's M610 list, and nothing here points back to that
' parent. The ComClass attribute exposes the same properties to COM callers.
Namespace Registros
<ComClass()> _
Public Class RegM610

#Region "Atributos"
    ''' <summary>
    ''' No field is derived from another: a field such as VL_CONT_PER is not recomputed when
    ''' VL_CONT_APUR or the adjustment fields change, so the caller must set each one and keep them
    ''' consistent.
    ''' </summary>
    Private _COD_CONT As String
    Private _VL_REC_BRT As String
    Private _VL_BC_CONT As String
    ''' <summary>
    ''' Rate and quantity fields stay strings, so no decimal separator or precision is applied here;
    ''' the caller decides how the text is formatted.
    ''' </summary>
    Private _ALIQ_COFINS As String
    Private _QUANT_BC_COFINS As String
    Private _ALIQ_COFINS_QUANT As String
    Private _VL_CONT_APUR As String
    Private _VL_AJUS_ACRES As String
    Private _VL_AJUS_REDUC As String
    Private _VL_CONT_DIFER As String
    Private _VL_CONT_DIFER_ANT As String
    Private _VL_CONT_PER As String
    ''' <summary>
    ''' These last three fields are independent of VL_BC_CONT; setting them does not change the
    ''' value stored there.
    ''' </summary>
    Private _VL_AJUS_ACRES_BC_PIS As String
    Private _VL_AJUS_REDUC_BC_PIS As String
    Private _VL_BC_CONT_AJUS As String
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' The tag is returned by assigning to the property name inside Get; it is fixed and cannot be
    ''' set.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            REG = "M610"
        End Get
    End Property

    Public Property COD_CONT() As String
        Get
            COD_CONT = _COD_CONT
        End Get
        Set(ByVal value As String)
            _COD_CONT = value
        End Set
    End Property

    Public Property VL_REC_BRT() As String
        Get
            VL_REC_BRT = _VL_REC_BRT
        End Get
        Set(ByVal value As String)
            _VL_REC_BRT = value
        End Set
    End Property

    Public Property VL_BC_CONT() As String
        Get
            VL_BC_CONT = _VL_BC_CONT
        End Get
        Set(ByVal value As String)
            _VL_BC_CONT = value
        End Set
    End Property

    Public Property ALIQ_COFINS() As String
        Get
            ALIQ_COFINS = _ALIQ_COFINS
        End Get
        Set(ByVal value As String)
            _ALIQ_COFINS = value
        End Set
    End Property

    Public Property QUANT_BC_COFINS() As String
        Get
            QUANT_BC_COFINS = _QUANT_BC_COFINS
        End Get
        Set(ByVal value As String)
            _QUANT_BC_COFINS = value
        End Set
    End Property

    Public Property ALIQ_COFINS_QUANT() As String
        Get
            ALIQ_COFINS_QUANT = _ALIQ_COFINS_QUANT
        End Get
        Set(ByVal value As String)
            _ALIQ_COFINS_QUANT = value
        End Set
    End Property

    Public Property VL_CONT_APUR() As String
        Get
            VL_CONT_APUR = _VL_CONT_APUR
        End Get
        Set(ByVal value As String)
            _VL_CONT_APUR = value
        End Set
    End Property

    Public Property VL_AJUS_ACRES() As String
        Get
            VL_AJUS_ACRES = _VL_AJUS_ACRES
        End Get
        Set(ByVal value As String)
            _VL_AJUS_ACRES = value
        End Set
    End Property

    Public Property VL_AJUS_REDUC() As String
        Get
            VL_AJUS_REDUC = _VL_AJUS_REDUC
        End Get
        Set(ByVal value As String)
            _VL_AJUS_REDUC = value
        End Set
    End Property

    Public Property VL_CONT_DIFER() As String
        Get
            VL_CONT_DIFER = _VL_CONT_DIFER
        End Get
        Set(ByVal value As String)
            _VL_CONT_DIFER = value
        End Set
    End Property

    Public Property VL_CONT_DIFER_ANT() As String
        Get
            VL_CONT_DIFER_ANT = _VL_CONT_DIFER_ANT
        End Get
        Set(ByVal value As String)
            _VL_CONT_DIFER_ANT = value
        End Set
    End Property

    Public Property VL_CONT_PER() As String
        Get
            VL_CONT_PER = _VL_CONT_PER
        End Get
        Set(ByVal value As String)
            _VL_CONT_PER = value
        End Set
    End Property

    Public Property VL_AJUS_ACRES_BC_PIS() As String
        Get
            VL_AJUS_ACRES_BC_PIS = _VL_AJUS_ACRES_BC_PIS
        End Get
        Set(ByVal value As String)
            _VL_AJUS_ACRES_BC_PIS = value
        End Set
    End Property

    Public Property VL_AJUS_REDUC_BC_PIS() As String
        Get
            VL_AJUS_REDUC_BC_PIS = _VL_AJUS_REDUC_BC_PIS
        End Get
        Set(ByVal value As String)
            _VL_AJUS_REDUC_BC_PIS = value
        End Set
    End Property

    Public Property VL_BC_CONT_AJUS() As String
        Get
            VL_BC_CONT_AJUS = _VL_BC_CONT_AJUS
        End Get
        Set(ByVal value As String)
            _VL_BC_CONT_AJUS = value
        End Set
    End Property

#End Region
End Class
End Namespace
