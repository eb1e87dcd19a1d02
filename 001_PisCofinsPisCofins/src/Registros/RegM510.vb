' Holds one record of six string fields plus a fixed tag, with no child list and no logic: each
' property stores and returns its value unchanged, and unset fields read as Nothing. No property
' here refers to another record class, so attaching this record to a parent is left to the caller.
Namespace Registros
<ComClass()> _
Public Class RegM510

#Region "Atributos"
    Private _IND_AJ As String
    Private _VL_AJ As String
    Private _COD_AJ As String
    Private _NUM_DOC As String
    Private _DESCR_AJ As String
    ''' <summary>
    ''' DT_REF is a String, not a Date, so no date format is enforced or converted when it is set.
    ''' </summary>
    Private _DT_REF As String
#End Region

#Region "Propriedades"

    Public ReadOnly Property REG() As String
        Get
            REG = "M510"
        End Get
    End Property

    Public Property IND_AJ() As String
        Get
            IND_AJ = _IND_AJ
        End Get
        Set(ByVal value As String)
            _IND_AJ = value
        End Set
    End Property

    Public Property VL_AJ() As String
        Get
            VL_AJ = _VL_AJ
        End Get
        Set(ByVal value As String)
            _VL_AJ = value
        End Set
    End Property

    Public Property COD_AJ() As String
        Get
            COD_AJ = _COD_AJ
        End Get
        Set(ByVal value As String)
            _COD_AJ = value
        End Set
    End Property

    Public Property NUM_DOC() As String
        Get
            NUM_DOC = _NUM_DOC
        End Get
        Set(ByVal value As String)
            _NUM_DOC = value
        End Set
    End Property

    Public Property DESCR_AJ() As String
        Get
            DESCR_AJ = _DESCR_AJ
        End Get
        Set(ByVal value As String)
            _DESCR_AJ = value
        End Set
    End Property

    Public Property DT_REF() As String
        Get
            DT_REF = _DT_REF
        End Get
        Set(ByVal value As String)
            _DT_REF = value
        End Set
    End Property

#End Region
End Class
End Namespace
