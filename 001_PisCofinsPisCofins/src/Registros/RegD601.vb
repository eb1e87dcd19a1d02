' Holds one record tagged with the fixed code "D601" and eight settable string fields; nothing is
' parsed, validated or computed, so unset fields stay Nothing.
Namespace Registros
    <ComClass()>
    Public Class RegD601

        ''' <summary>
        ''' REG has no setter, so the tag always matches the class.
        ''' </summary>
        Public ReadOnly Property REG As String
            Get
                Return "D601"
            End Get
        End Property
        Public Property COD_CLASS                                   As String
        Public Property VL_ITEM                                     As String
        Public Property VL_DESC                                     As String
        Public Property CST_PIS                                     As String
        Public Property VL_BC_PIS                                   As String
        Public Property ALIQ_PIS                                    As String
        Public Property VL_PIS                                      As String
        Public Property COD_CTA                                     As String

    End Class
End Namespace
