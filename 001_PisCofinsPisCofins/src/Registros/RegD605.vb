' Same shape as the D601 record, but tagged "D605" and carrying COFINS-named fields in place of
' PIS-named ones; all eight values are plain strings with no checks.
Namespace Registros
    <ComClass()>
    Public Class RegD605

        Public ReadOnly Property REG As String
            Get
                Return "D605"
            End Get
        End Property
        Public Property COD_CLASS                                   As String
        Public Property VL_ITEM                                     As String
        Public Property VL_DESC                                     As String
        ''' <summary>
        ''' Amounts and rates are kept as text, so any number formatting is left to whoever fills or
        ''' reads them.
        ''' </summary>
        Public Property CST_COFINS                                  As String
        Public Property VL_BC_COFINS                                As String
        Public Property ALIQ_COFINS                                 As String
        Public Property VL_COFINS                                   As String
        Public Property COD_CTA                                     As String

    End Class
End Namespace
