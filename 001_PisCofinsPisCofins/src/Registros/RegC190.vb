' Holds one C190 record with its children: lists of RegC191 and RegC195 lines, plus single C198
' and C199 records. The constructor creates both lists empty, while C198 and C199 stay Nothing
' until a caller assigns them. TotItem sums VL_ITEM over the C191 children. Unlike RegC180 it has
' no Equals override, so two instances are equal only if they are the same object.
Namespace Registros
<ComClass()>
Public Class RegC190

    Public Sub New()
        privateC191 = New List(Of RegC191)
        privateC195 = New List(Of RegC195)
    End Sub

    Public ReadOnly Property REG As String
        Get
            REG = "C190"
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

    Private privateDT_REF_INI As String
    Public Property DT_REF_INI As String
        Get
            DT_REF_INI = privateDT_REF_INI
        End Get

        Set(ByVal Value As String)
            privateDT_REF_INI = Value
        End Set
    End Property

    Private privateDT_REF_FIN As String
    Public Property DT_REF_FIN As String
        Get
            DT_REF_FIN = privateDT_REF_FIN
        End Get

        Set(ByVal Value As String)
            privateDT_REF_FIN = Value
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
    ''' VL_TOT_ITEM is text here, unlike the Decimal in RegC180, and it is never compared with
    ''' TotItem.
    ''' </summary>
    Private privateVL_TOT_ITEM As String
    Public Property VL_TOT_ITEM As String
        Get
            VL_TOT_ITEM = privateVL_TOT_ITEM
        End Get

        Set(ByVal Value As String)
            privateVL_TOT_ITEM = Value
        End Set
    End Property

    ''' <summary>
    ''' TotItem loops over this field directly, so setting C191 to Nothing makes TotItem fail.
    ''' </summary>
    Private privateC191 As List(Of RegC191)
    Public Property C191 As List(Of RegC191)
        Get
            C191 = privateC191
        End Get

        Set(ByVal Value As List(Of RegC191))
            privateC191 = Value
        End Set
    End Property

    Private privateC195 As List(Of RegC195)
    Public Property C195 As List(Of RegC195)
        Get
            C195 = privateC195
        End Get

        Set(ByVal Value As List(Of RegC195))
            privateC195 = Value
        End Set
    End Property

    Private privateC198 As RegC198
    Public Property C198 As RegC198
        Get
            C198 = privateC198
        End Get

        Set(ByVal Value As RegC198)
            privateC198 = Value
        End Set
    End Property

    Private privateC199 As RegC199
    Public Property C199 As RegC199
        Get
            C199 = privateC199
        End Get

        Set(ByVal Value As RegC199)
            privateC199 = Value
        End Set
    End Property

    ''' <summary>
    ''' RegC191.VL_ITEM is text, so each value is converted to a number as it is added. An empty
    ''' list gives 0, and a text value that cannot be converted makes the call fail. Children in
    ''' C195 are not counted.
    ''' </summary>
    Public Function TotItem() As Decimal
        Dim rTotItem = 0D
        For Each item In privateC191
            rTotItem += item.VL_ITEM
        Next
        Return rTotItem
    End Function

End Class
End Namespace
