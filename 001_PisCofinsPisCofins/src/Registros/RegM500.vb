' Holds one parent record and its child records as in-memory objects. Every field is kept as the
' exact String assigned, so nothing here parses, rounds or validates a value. RegM500 owns a list
' of RegM505 objects through its M505 property, which is how the nesting is represented; RegM505
' holds no link back to its parent. Each class reports its fixed tag through a read-only REG
' property instead of storing it, and both are ComClass types, so the same properties are
' reachable from COM clients.
Namespace Registros
''' <summary>
''' ComClass makes the compiler generate COM interfaces for the public members and needs a public
''' parameterless constructor, which the class gets implicitly, so declaring only a constructor with
''' parameters would break COM creation.
''' </summary>
<ComClass()> _
Public Class RegM500

#Region "Atributos"
    ''' <summary>
    ''' Every scalar field is a String that starts as Nothing, so a property never set reads back as
    ''' Nothing rather than an empty string or zero, and code that writes the record out must handle
    ''' that case.
    ''' </summary>
    Private _COD_CRED As String
    Private _IND_CRED_ORI As String
    Private _VL_BC_COFINS As String
    Private _ALIQ_COFINS As String
    Private _QUANT_BC_COFINS As String
    Private _ALIQ_COFINS_QUANT As String
    Private _VL_CRED As String
    Private _VL_AJUS_ACRES As String
    Private _VL_AJUS_REDUC As String
    Private _VL_CRED_DIFER As String
    Private _VL_CRED_DISP As String
    Private _IND_DESC_CRED As String
    Private _VL_CRED_DESC As String
    Private _SLD_CRED As String
    Private _COD_FILIAL As String

    ''' <summary>
    ''' Declared without New, so M505 returns Nothing until a caller assigns a list, and adding
    ''' children before then raises a NullReferenceException.
    ''' </summary>
    Private _M505 As List(Of RegM505)

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Assigning to the property name sets the Get's return value; with no setter the tag is fixed
    ''' per class.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            REG = "M500"
        End Get
    End Property

    ''' <summary>
    ''' Each setter below stores the given string unchanged, including Nothing or text that is not a
    ''' number, and each getter returns it as stored.
    ''' </summary>
    Public Property COD_CRED() As String
        Get
            COD_CRED = _COD_CRED
        End Get
        Set(ByVal value As String)
            _COD_CRED = value
        End Set
    End Property

    Public Property IND_CRED_ORI() As String
        Get
            IND_CRED_ORI = _IND_CRED_ORI
        End Get
        Set(ByVal value As String)
            _IND_CRED_ORI = value
        End Set
    End Property

    Public Property VL_BC_COFINS() As String
        Get
            VL_BC_COFINS = _VL_BC_COFINS
        End Get
        Set(ByVal value As String)
            _VL_BC_COFINS = value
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

    Public Property VL_CRED() As String
        Get
            VL_CRED = _VL_CRED
        End Get
        Set(ByVal value As String)
            _VL_CRED = value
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

    Public Property VL_CRED_DIFER() As String
        Get
            VL_CRED_DIFER = _VL_CRED_DIFER
        End Get
        Set(ByVal value As String)
            _VL_CRED_DIFER = value
        End Set
    End Property

    Public Property VL_CRED_DISP() As String
        Get
            VL_CRED_DISP = _VL_CRED_DISP
        End Get
        Set(ByVal value As String)
            _VL_CRED_DISP = value
        End Set
    End Property

    Public Property IND_DESC_CRED() As String
        Get
            IND_DESC_CRED = _IND_DESC_CRED
        End Get
        Set(ByVal value As String)
            _IND_DESC_CRED = value
        End Set
    End Property

    Public Property VL_CRED_DESC() As String
        Get
            VL_CRED_DESC = _VL_CRED_DESC
        End Get
        Set(ByVal value As String)
            _VL_CRED_DESC = value
        End Set
    End Property

    Public Property SLD_CRED() As String
        Get
            SLD_CRED = _SLD_CRED
        End Get
        Set(ByVal value As String)
            _SLD_CRED = value
        End Set
    End Property

    ''' <summary>
    ''' COD_FILIAL exists on both RegM500 and RegM505 with nothing tying them, so a child's value
    ''' does not follow its parent's and must be set on each.
    ''' </summary>
    Public Property COD_FILIAL() As String
        Get
            COD_FILIAL = _COD_FILIAL
        End Get
        Set(ByVal value As String)
            _COD_FILIAL = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the list reference, not a copy, so the caller and this object share one
    ''' List and later changes through either are seen by both.
    ''' </summary>
    Public Property M505() As List(Of RegM505)
        Get
            M505 = _M505
        End Get
        Set(ByVal value As List(Of RegM505))
            _M505 = value
        End Set
    End Property

#End Region
End Class

''' <summary>
''' RegM505 holds no child list and no reference to its parent, so code walking the records must
''' start from RegM500.
''' </summary>
<ComClass()> _
Public Class RegM505

#Region "Atributos"
    Private _NAT_BC_CRED As String
    Private _CST_COFINS As String
    Private _VL_BC_COFINS_TOT As String
    Private _VL_BC_COFINS_CUM As String
    Private _VL_BC_COFINS_NC As String
    ''' <summary>
    ''' Separate from RegM500's VL_BC_COFINS; nothing sums children into the parent, so any total
    ''' there must be set by the caller.
    ''' </summary>
    Private _VL_BC_COFINS As String
    Private _QUANT_BC_COFINS_TOT As String
    Private _QUANT_BC_COFINS As String
    Private _DESC_CRED As String
    Private _COD_FILIAL As String
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' The tag differs from RegM500's, so the tag alone tells the two objects apart.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            REG = "M505"
        End Get
    End Property

    Public Property NAT_BC_CRED() As String
        Get
            NAT_BC_CRED = _NAT_BC_CRED
        End Get
        Set(ByVal value As String)
            _NAT_BC_CRED = value
        End Set
    End Property

    Public Property CST_COFINS() As String
        Get
            CST_COFINS = _CST_COFINS
        End Get
        Set(ByVal value As String)
            _CST_COFINS = value
        End Set
    End Property

    Public Property VL_BC_COFINS_TOT() As String
        Get
            VL_BC_COFINS_TOT = _VL_BC_COFINS_TOT
        End Get
        Set(ByVal value As String)
            _VL_BC_COFINS_TOT = value
        End Set
    End Property

    Public Property VL_BC_COFINS_CUM() As String
        Get
            VL_BC_COFINS_CUM = _VL_BC_COFINS_CUM
        End Get
        Set(ByVal value As String)
            _VL_BC_COFINS_CUM = value
        End Set
    End Property

    Public Property VL_BC_COFINS_NC() As String
        Get
            VL_BC_COFINS_NC = _VL_BC_COFINS_NC
        End Get
        Set(ByVal value As String)
            _VL_BC_COFINS_NC = value
        End Set
    End Property

    Public Property VL_BC_COFINS() As String
        Get
            VL_BC_COFINS = _VL_BC_COFINS
        End Get
        Set(ByVal value As String)
            _VL_BC_COFINS = value
        End Set
    End Property

    Public Property QUANT_BC_COFINS_TOT() As String
        Get
            QUANT_BC_COFINS_TOT = _QUANT_BC_COFINS_TOT
        End Get
        Set(ByVal value As String)
            _QUANT_BC_COFINS_TOT = value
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

    Public Property DESC_CRED() As String
        Get
            DESC_CRED = _DESC_CRED
        End Get
        Set(ByVal value As String)
            _DESC_CRED = value
        End Set
    End Property

    Public Property COD_FILIAL() As String
        Get
            COD_FILIAL = _COD_FILIAL
        End Get
        Set(ByVal value As String)
            _COD_FILIAL = value
        End Set
    End Property

#End Region
End Class
End Namespace
