' Holds one A120 record as a plain data object: a fixed REG code plus eight text fields that
' callers fill through the setters and read back through the getters. Each property returns
' exactly the string last assigned, with no parsing, trimming or validation, and an unset field
' reads back as Nothing. The class is marked for COM exposure, so COM clients can reach the same
' properties.
Imports PisCofins.PisCofins.Utils

Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegA120
    ''' <summary>
    ''' REG has no setter and always returns "A120", so callers cannot change the record type.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "A120"
        End Get
    End Property

    ''' <summary>
    ''' Amounts are kept as strings, so the decimal separator, precision and padding are whatever
    ''' the caller supplies; nothing here converts, rounds or sums them.
    ''' </summary>
    Private privateVL_TOT_SERV As String
    Public Property VL_TOT_SERV() As String
        Set(ByVal value As String)
            privateVL_TOT_SERV = value
        End Set
        Get
            Return privateVL_TOT_SERV
        End Get
    End Property
    Private privateVL_BC_PIS As String
    Public Property VL_BC_PIS() As String
        Set(ByVal value As String)
            privateVL_BC_PIS = value
        End Set
        Get
            Return privateVL_BC_PIS
        End Get
    End Property
    Private privateVL_PIS_IMP As String
    Public Property VL_PIS_IMP() As String
        Set(ByVal value As String)
            privateVL_PIS_IMP = value
        End Set
        Get
            Return privateVL_PIS_IMP
        End Get
    End Property
    ''' <summary>
    ''' DT_PAG_PIS and DT_PAG_COFINS are also unchecked text, and any format the caller sets is
    ''' returned as is.
    ''' </summary>
    Private privateDT_PAG_PIS As String
    Public Property DT_PAG_PIS() As String
        Set(ByVal value As String)
            privateDT_PAG_PIS = value
        End Set
        Get
            Return privateDT_PAG_PIS
        End Get
    End Property
    Private privateVL_BC_COFINS As String
    Public Property VL_BC_COFINS() As String
        Set(ByVal value As String)
            privateVL_BC_COFINS = value
        End Set
        Get
            Return privateVL_BC_COFINS
        End Get
    End Property
    Private privateVL_COFINS_IMP As String
    Public Property VL_COFINS_IMP() As String
        Set(ByVal value As String)
            privateVL_COFINS_IMP = value
        End Set
        Get
            Return privateVL_COFINS_IMP
        End Get
    End Property
    Private privateDT_PAG_COFINS As String
    Public Property DT_PAG_COFINS() As String
        Set(ByVal value As String)
            privateDT_PAG_COFINS = value
        End Set
        Get
            Return privateDT_PAG_COFINS
        End Get
    End Property
    ''' <summary>
    ''' LOC_EXE_SERV is free text, and an empty string and Nothing are kept apart rather than
    ''' normalised.
    ''' </summary>
    Private privateLOC_EXE_SERV As String
    Public Property LOC_EXE_SERV() As String
        Set(ByVal value As String)
            privateLOC_EXE_SERV = value
        End Set
        Get
            Return privateLOC_EXE_SERV
        End Get
    End Property
End Class
End Namespace
