' Holds one C180 record as typed fields plus two child lists, C181 and C185, for its PIS and
' COFINS detail lines. The constructor creates both lists empty, so callers can add children at
' once, though the setters can still replace a list with Nothing. TotItem sums VL_ITEM over the
' C181 children only. Equals and GetHashCode both key on COD_VALID alone, so two records with the
' same COD_VALID count as equal in lists and dictionaries.
Namespace Registros
<ComClass()>
Public Class RegC180

    Public Sub New() 'Construtor
        privateC181 = New List(Of RegC181)
        privateC185 = New List(Of RegC185)
    End Sub

    ''' <summary>
    ''' The record type is fixed text. It has no setter and no backing field.
    ''' </summary>
    Public ReadOnly Property REG As String
        Get
            REG = "C180"
        End Get
    End Property

    Private privateCOD_MOD As String
    Public Property COD_MOD As String
        Get
            COD_MOD = privateCOD_MOD
        End Get

        Set(ByVal Value As String)
            privateCOD_MOD = Value
        End Set
    End Property

    Private privateDT_DOC_INI As String
    Public Property DT_DOC_INI As String
        Get
            DT_DOC_INI = privateDT_DOC_INI
        End Get

        Set(ByVal Value As String)
            privateDT_DOC_INI = Value
        End Set
    End Property

    Private privateDT_DOC_FIN As String
    Public Property DT_DOC_FIN As String
        Get
            DT_DOC_FIN = privateDT_DOC_FIN
        End Get

        Set(ByVal Value As String)
            privateDT_DOC_FIN = Value
        End Set
    End Property

    Private privateCOD_ITEM As String
    Public Property COD_ITEM As String
        Get
            COD_ITEM = privateCOD_ITEM
        End Get

        Set(ByVal Value As String)
            privateCOD_ITEM = Value
        End Set
    End Property

    Private privateCOD_NCM As String
    Public Property COD_NCM As String
        Get
            COD_NCM = privateCOD_NCM
        End Get

        Set(ByVal Value As String)
            privateCOD_NCM = Value
        End Set
    End Property

    Private privateEX_IPI As String
    Public Property EX_IPI As String
        Get
            EX_IPI = privateEX_IPI
        End Get

        Set(ByVal Value As String)
            privateEX_IPI = Value
        End Set
    End Property

    ''' <summary>
    ''' VL_TOT_ITEM is stored as given and is never compared with TotItem here. A caller that needs
    ''' the two to agree must check that itself.
    ''' </summary>
    Private privateVL_TOT_ITEM As Decimal
    Public Property VL_TOT_ITEM As Decimal
        Get
            VL_TOT_ITEM = privateVL_TOT_ITEM
        End Get

        Set(ByVal Value As Decimal)
            privateVL_TOT_ITEM = Value
        End Set
    End Property

    Private privateCOD_VALID As String
    Public Property COD_VALID As String
        Get
            COD_VALID = privateCOD_VALID
        End Get

        Set(ByVal Value As String)
            privateCOD_VALID = Value
        End Set
    End Property

    Private privateC181 As List(Of RegC181)
    Public Property C181 As List(Of RegC181)
        Get
            C181 = privateC181
        End Get

        Set(ByVal Value As List(Of RegC181))
            privateC181 = Value
        End Set
    End Property

    Private privateC185 As List(Of RegC185)
    Public Property C185 As List(Of RegC185)
        Get
            C185 = privateC185
        End Get

        Set(ByVal Value As List(Of RegC185))
            privateC185 = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty C181 list gives 0. Children worth 10.50 and 4.25 give 14.75. Children in C185 are
    ''' not counted.
    ''' </summary>
    Public Function TotItem() As Decimal
        Dim rTotItem = 0D
        For Each item In privateC181
            rTotItem += item.VL_ITEM
        Next
        Return rTotItem
    End Function

    ''' <summary>
    ''' Nothing or any other type gives False. Otherwise only COD_VALID is compared,
    ''' case-sensitively, so COD_VALID must be set on this instance before the call.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Not (TypeOf obj Is RegC180) Then
            Return False
        End If

        Return privateCOD_VALID.Equals(DirectCast(obj, RegC180).privateCOD_VALID)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Integer = 5
        hash *= 7
        ' 35 times the hash of COD_VALID is computed as a Long so it cannot overflow, and Mod
        ' Integer.MaxValue brings it back into Integer range; a hash of 100 gives 3500. Equal
        ' COD_VALID values give equal results, matching Equals.
        hash = CInt((CLng(hash) * privateCOD_VALID.GetHashCode) Mod Integer.MaxValue)
        Return hash
    End Function

End Class
End Namespace
