' Holds one record fixed to code "F120" with eighteen settable string fields, including PIS and
' COFINS groups that mirror those in the F100 record. Values are stored untouched, and no totals
' or rates are derived.
Namespace Registros
    <ComClass()>
    Public Class RegF120

        Public ReadOnly Property REG As String
            Get
                Return "F120"
            End Get
        End Property
        Public Property NAT_BC_CRED                                 As String
        Public Property IDENT_BEM_IMOB                              As String
        Public Property IND_ORIG_CRED                               As String
        Public Property IND_UTIL_BEM_IMOB                           As String
        ''' <summary>
        ''' No property here is computed from another, so VL_OPER_DEP, PARC_OPER_NAO_BC_CRED and the
        ''' VL_BC_PIS and VL_BC_COFINS values are each kept exactly as set.
        ''' </summary>
        Public Property VL_OPER_DEP                                 As String
        Public Property PARC_OPER_NAO_BC_CRED                       As String
        Public Property CST_PIS                                     As String
        Public Property VL_BC_PIS                                   As String
        Public Property ALIQ_PIS                                    As String
        Public Property VL_PIS                                      As String
        Public Property CST_COFINS                                  As String
        Public Property VL_BC_COFINS                                As String
        Public Property ALIQ_COFINS                                 As String
        Public Property VL_COFINS                                   As String
        Public Property COD_CTA                                     As String
        Public Property COD_CCUS                                    As String
        Public Property DESC_BEM_IMOB                               As String
        ''' <summary>
        ''' COD_FILIAL is a string like its namesake in the F010 and F100 records, and no link
        ''' between them is kept here.
        ''' </summary>
        Public Property COD_FILIAL                                  As String

    End Class
End Namespace
