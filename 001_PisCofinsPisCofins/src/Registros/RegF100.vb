' Holds one record fixed to code "F100" with nineteen settable string fields: operation data plus
' separate PIS and COFINS groups. The class does no arithmetic, so nothing ties a VL_PIS value to
' its VL_BC_PIS and ALIQ_PIS inputs.
Namespace Registros
    ''' <summary>
    ''' ComClass exposes these properties to COM callers, which works because the class keeps its
    ''' implicit public parameterless constructor.
    ''' </summary>
    <ComClass()>
    Public Class RegF100

        Public ReadOnly Property REG As String
            Get
                Return "F100"
            End Get
        End Property
        Public Property IND_OPER                                    As String
        Public Property COD_PART                                    As String
        Public Property COD_ITEM                                    As String
        ''' <summary>
        ''' DT_OPER is a string, so no date format is enforced and whatever text is assigned is kept
        ''' as is.
        ''' </summary>
        Public Property DT_OPER                                     As String
        Public Property VL_OPER                                     As String
        Public Property CST_PIS                                     As String
        Public Property VL_BC_PIS                                   As String
        Public Property ALIQ_PIS                                    As String
        Public Property VL_PIS                                      As String
        Public Property CST_COFINS                                  As String
        Public Property VL_BC_COFINS                                As String
        Public Property ALIQ_COFINS                                 As String
        Public Property VL_COFINS                                   As String
        Public Property NAT_BC_CRED                                 As String
        Public Property IND_ORIG_CRED                               As String
        Public Property COD_CTA                                     As String
        Public Property COD_CCUS                                    As String
        Public Property DESC_DOC_OPER                               As String
        Public Property COD_FILIAL                                  As String

    End Class
End Namespace
