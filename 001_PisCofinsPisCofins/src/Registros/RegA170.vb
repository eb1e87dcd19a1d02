' Holds one A170 item record as a mutable data object: a fixed REG code, a CodNf value kept beside
' the record fields, and seventeen text fields set and read through paired properties. Every
' getter returns the stored string unchanged, so any formatting, validation or arithmetic between
' fields has to happen outside this class. Unset fields read as Nothing.
Imports PisCofins.PisCofins.Utils

Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegA170

    ''' <summary>
    ''' RegC100 has a property with the same name and type, and nothing in either class links the
    ''' two. Callers that use CodNf to match items to a document must assign matching values to both
    ''' themselves.
    ''' </summary>
    Private privateCodNf As String
    Public Property CodNf() As String
        Set(ByVal value As String)
            privateCodNf = value
        End Set
        Get
            Return privateCodNf
        End Get
    End Property
    ''' <summary>
    ''' REG is read-only and always "A170", so callers cannot relabel an item record.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "A170"
        End Get
    End Property

    ''' <summary>
    ''' NUM_ITEM is a plain string, so neither ordering nor uniqueness of item numbers is enforced,
    ''' and two items may carry the same value.
    ''' </summary>
    Private privateNUM_ITEM As String
    Public Property NUM_ITEM() As String
        Set(ByVal value As String)
            privateNUM_ITEM = value
        End Set
        Get
            Return privateNUM_ITEM
        End Get
    End Property
    Private privateCOD_ITEM As String
    Public Property COD_ITEM() As String
        Set(ByVal value As String)
            privateCOD_ITEM = value
        End Set
        Get
            Return privateCOD_ITEM
        End Get
    End Property
    Private privateDESCR_COMPL As String
    Public Property DESCR_COMPL() As String
        Set(ByVal value As String)
            privateDESCR_COMPL = value
        End Set
        Get
            Return privateDESCR_COMPL
        End Get
    End Property
    ''' <summary>
    ''' VL_ITEM and VL_DESC are independent strings and no net value is derived from them. For
    ''' example, setting "100,00" and "10,00" leaves no "90,00" anywhere in this object.
    ''' </summary>
    Private privateVL_ITEM As String
    Public Property VL_ITEM() As String
        Set(ByVal value As String)
            privateVL_ITEM = value
        End Set
        Get
            Return privateVL_ITEM
        End Get
    End Property
    Private privateVL_DESC As String
    Public Property VL_DESC() As String
        Set(ByVal value As String)
            privateVL_DESC = value
        End Set
        Get
            Return privateVL_DESC
        End Get
    End Property
    Private privateNAT_BC_CRED As String
    Public Property NAT_BC_CRED() As String
        Set(ByVal value As String)
            privateNAT_BC_CRED = value
        End Set
        Get
            Return privateNAT_BC_CRED
        End Get
    End Property
    Private privateIND_ORIG_CRED As String
    Public Property IND_ORIG_CRED() As String
        Set(ByVal value As String)
            privateIND_ORIG_CRED = value
        End Set
        Get
            Return privateIND_ORIG_CRED
        End Get
    End Property
    Private privateCST_PIS As String
    Public Property CST_PIS() As String
        Set(ByVal value As String)
            privateCST_PIS = value
        End Set
        Get
            Return privateCST_PIS
        End Get
    End Property
    ''' <summary>
    ''' Base, rate and amount are stored separately and never recomputed. Setting VL_BC_PIS to
    ''' "100,00" and ALIQ_PIS to "2,00" leaves VL_PIS as Nothing until the caller assigns it, so the
    ''' three values can disagree unless the caller keeps them consistent.
    ''' </summary>
    Private privateVL_BC_PIS As String
    Public Property VL_BC_PIS() As String
        Set(ByVal value As String)
            privateVL_BC_PIS = value
        End Set
        Get
            Return privateVL_BC_PIS
        End Get
    End Property
    Private privateALIQ_PIS As String
    Public Property ALIQ_PIS() As String
        Set(ByVal value As String)
            privateALIQ_PIS = value
        End Set
        Get
            Return privateALIQ_PIS
        End Get
    End Property
    Private privateVL_PIS As String
    Public Property VL_PIS() As String
        Set(ByVal value As String)
            privateVL_PIS = value
        End Set
        Get
            Return privateVL_PIS
        End Get
    End Property
    Private privateCST_COFINS As String
    Public Property CST_COFINS() As String
        Set(ByVal value As String)
            privateCST_COFINS = value
        End Set
        Get
            Return privateCST_COFINS
        End Get
    End Property
    ''' <summary>
    ''' The COFINS trio follows the same rule as the PIS trio: no value here is derived from
    ''' another.
    ''' </summary>
    Private privateVL_BC_COFINS As String
    Public Property VL_BC_COFINS() As String
        Set(ByVal value As String)
            privateVL_BC_COFINS = value
        End Set
        Get
            Return privateVL_BC_COFINS
        End Get
    End Property
    Private privateALIQ_COFINS As String
    Public Property ALIQ_COFINS() As String
        Set(ByVal value As String)
            privateALIQ_COFINS = value
        End Set
        Get
            Return privateALIQ_COFINS
        End Get
    End Property
    Private privateVL_COFINS As String
    Public Property VL_COFINS() As String
        Set(ByVal value As String)
            privateVL_COFINS = value
        End Set
        Get
            Return privateVL_COFINS
        End Get
    End Property
    ''' <summary>
    ''' COD_CTA and COD_CCUS are free text, and no lookup or existence check is made against other
    ''' records.
    ''' </summary>
    Private privateCOD_CTA As String
    Public Property COD_CTA() As String
        Set(ByVal value As String)
            privateCOD_CTA = value
        End Set
        Get
            Return privateCOD_CTA
        End Get
    End Property
    Private privateCOD_CCUS As String
    Public Property COD_CCUS() As String
        Set(ByVal value As String)
            privateCOD_CCUS = value
        End Set
        Get
            Return privateCOD_CCUS
        End Get
    End Property
End Class
End Namespace
