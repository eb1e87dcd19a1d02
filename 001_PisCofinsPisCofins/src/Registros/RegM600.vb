' Holds a parent record of twelve string value fields and three child lists, together with RegM605
' as one of its child types. Every scalar is stored as the exact string assigned, with no
' arithmetic linking the totals to each other or to the children, so keeping the values consistent
' rests on whoever fills them. The lists M605, M610 and M620 are plain List references that start
' as Nothing and must be assigned before items are added. Both classes are ComClass types and
' expose a fixed tag through a read-only REG property.
Namespace Registros
<ComClass()> _
Public Class RegM600

#Region "Atributos"
    ''' <summary>
    ''' These fields are independent strings; for example a value set in VL_TOT_CONT_REC is not
    ''' checked against VL_CONT_NC_REC or VL_CONT_CUM_REC, so a mismatch passes through unchanged.
    ''' </summary>
    Private _VL_TOT_CONT_NC_PER As String
    Private _VL_TOT_CRED_DESC As String
    Private _VL_TOT_CRED_DESC_ANT As String
    Private _VL_TOT_CONT_NC_DEV As String
    Private _VL_RET_NC As String
    Private _VL_OUT_DED_NC As String
    Private _VL_CONT_NC_REC As String
    Private _VL_TOT_CONT_CUM_PER As String
    Private _VL_RET_CUM As String
    Private _VL_OUT_DED_CUM As String
    Private _VL_CONT_CUM_REC As String
    Private _VL_TOT_CONT_REC As String
    ''' <summary>
    ''' Declared without New, so each list property returns Nothing until assigned; an empty list
    ''' and an unassigned one are different states that a reader of this object must tell apart.
    ''' </summary>
    Private _M605 As List(Of RegM605)
    Private _M610 As List(Of RegM610)
    Private _M620 As List(Of RegM620)
#End Region

#Region "Propriedades"

    Public ReadOnly Property REG() As String
        Get
            REG = "M600"
        End Get
    End Property

    Public Property VL_TOT_CONT_NC_PER() As String
        Get
            VL_TOT_CONT_NC_PER = _VL_TOT_CONT_NC_PER
        End Get
        Set(ByVal value As String)
            _VL_TOT_CONT_NC_PER = value
        End Set
    End Property

    Public Property VL_TOT_CRED_DESC() As String
        Get
            VL_TOT_CRED_DESC = _VL_TOT_CRED_DESC
        End Get
        Set(ByVal value As String)
            _VL_TOT_CRED_DESC = value
        End Set
    End Property

    Public Property VL_TOT_CRED_DESC_ANT() As String
        Get
            VL_TOT_CRED_DESC_ANT = _VL_TOT_CRED_DESC_ANT
        End Get
        Set(ByVal value As String)
            _VL_TOT_CRED_DESC_ANT = value
        End Set
    End Property

    Public Property VL_TOT_CONT_NC_DEV() As String
        Get
            VL_TOT_CONT_NC_DEV = _VL_TOT_CONT_NC_DEV
        End Get
        Set(ByVal value As String)
            _VL_TOT_CONT_NC_DEV = value
        End Set
    End Property

    Public Property VL_RET_NC() As String
        Get
            VL_RET_NC = _VL_RET_NC
        End Get
        Set(ByVal value As String)
            _VL_RET_NC = value
        End Set
    End Property

    Public Property VL_OUT_DED_NC() As String
        Get
            VL_OUT_DED_NC = _VL_OUT_DED_NC
        End Get
        Set(ByVal value As String)
            _VL_OUT_DED_NC = value
        End Set
    End Property

    Public Property VL_CONT_NC_REC() As String
        Get
            VL_CONT_NC_REC = _VL_CONT_NC_REC
        End Get
        Set(ByVal value As String)
            _VL_CONT_NC_REC = value
        End Set
    End Property

    Public Property VL_TOT_CONT_CUM_PER() As String
        Get
            VL_TOT_CONT_CUM_PER = _VL_TOT_CONT_CUM_PER
        End Get
        Set(ByVal value As String)
            _VL_TOT_CONT_CUM_PER = value
        End Set
    End Property

    Public Property VL_RET_CUM() As String
        Get
            VL_RET_CUM = _VL_RET_CUM
        End Get
        Set(ByVal value As String)
            _VL_RET_CUM = value
        End Set
    End Property

    Public Property VL_OUT_DED_CUM() As String
        Get
            VL_OUT_DED_CUM = _VL_OUT_DED_CUM
        End Get
        Set(ByVal value As String)
            _VL_OUT_DED_CUM = value
        End Set
    End Property

    Public Property VL_CONT_CUM_REC() As String
        Get
            VL_CONT_CUM_REC = _VL_CONT_CUM_REC
        End Get
        Set(ByVal value As String)
            _VL_CONT_CUM_REC = value
        End Set
    End Property

    Public Property VL_TOT_CONT_REC() As String
        Get
            VL_TOT_CONT_REC = _VL_TOT_CONT_REC
        End Get
        Set(ByVal value As String)
            _VL_TOT_CONT_REC = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a list stores the reference, so items the caller adds later appear here too, and
    ''' the same list could end up shared with another parent object.
    ''' </summary>
    Public Property M605() As List(Of RegM605)
        Get
            M605 = _M605
        End Get
        Set(ByVal value As List(Of RegM605))
            _M605 = value
        End Set
    End Property

    Public Property M610() As List(Of RegM610)
        Get
            M610 = _M610
        End Get
        Set(ByVal value As List(Of RegM610))
            _M610 = value
        End Set
    End Property

    Public Property M620() As List(Of RegM620)
        Get
            M620 = _M620
        End Get
        Set(ByVal value As List(Of RegM620))
            _M620 = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' RegM605 holds three values and no child list; it is linked to a RegM600 only by sitting in that
''' object's M605 list, not by any field of its own.
''' </summary>
<ComClass()> _
Public Class RegM605

#Region "Atributos"
    ''' <summary>
    ''' NUM_CAMPO is a String like every other field, so any numeric meaning must be parsed by the
    ''' caller.
    ''' </summary>
    Private _NUM_CAMPO As String
    Private _COD_REC As String
    Private _VL_DEBITO As String

#End Region

#Region "Propriedades"

    Public ReadOnly Property REG() As String
        Get
            REG = "M605"
        End Get
    End Property

    Public Property NUM_CAMPO() As String
        Get
            NUM_CAMPO = _NUM_CAMPO
        End Get
        Set(ByVal value As String)
            _NUM_CAMPO = value
        End Set
    End Property

    Public Property COD_REC() As String
        Get
            COD_REC = _COD_REC
        End Get
        Set(ByVal value As String)
            _COD_REC = value
        End Set
    End Property

    Public Property VL_DEBITO() As String
        Get
            VL_DEBITO = _VL_DEBITO
        End Get
        Set(ByVal value As String)
            _VL_DEBITO = value
        End Set
    End Property

#End Region
End Class
End Namespace
