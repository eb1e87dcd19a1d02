' Holds one M100 record and its child records as String properties, with no parsing, formatting or
' calculation. Each class returns its own record code through a read-only REG property. A RegM100
' holds its M105 children as a list and its M110 child as a single object. Nothing here creates
' these children, so callers must build and assign them.
Namespace Registros

    ''' <summary>
    ''' ComClass makes the class and its public members visible to COM callers.
    ''' </summary>
    <ComClass()>
    Public Class RegM100

#Region "Construtor"

        'Implementação do calculo de créditos provenientes da apuração não cumulativa

#End Region

#Region "Propriedades do Registro M100"

        ''' <summary>
        ''' The record code is fixed and has no setter, so it always matches the class.
        ''' </summary>
        Public ReadOnly Property REG As String
            Get
                Return "M100"
            End Get
        End Property

        Public Property COD_CRED As String

        Public Property IND_CRED_ORI As String

        ''' <summary>
        ''' Amounts, rates and quantities are stored as the caller gives them, so any decimal
        ''' separator or padding passes through unchecked.
        ''' </summary>
        Public Property VL_BC_PIS As String

        Public Property ALIQ_PIS As String

        Public Property QUANT_BC_PIS As String

        Public Property ALIQ_PIS_QUANT As String

        Public Property VL_CRED As String

        Public Property VL_AJUS_ACRES As String

        Public Property VL_AJUS_REDUC As String

        Public Property VL_CRED_DIF As String

        Public Property VL_CRED_DISP As String

        Public Property IND_DESC_CRED As String

        Public Property VL_CRED_DESC As String

        Public Property SLD_CRED As String

        Public Property COD_FILIAL As String

        'Informações Complementares
        Public Property M105 As List(Of RegM105)

        ''' <summary>
        ''' Unlike M105, only one M110 child is held, and assigning it again replaces the previous
        ''' one. Both child properties start as Nothing, so check them before use.
        ''' </summary>
        Public Property M110 As RegM110

#End Region

    End Class

    ''' <summary>
    ''' Detail record held in RegM100.M105; it keeps no reference back to its parent.
    ''' </summary>
    <ComClass()>
    Public Class RegM105

#Region "Propriedades do Registro M105"

        Public ReadOnly Property REG As String
            Get
                Return "M105"
            End Get
        End Property

        Public Property NAT_BC_CRED As String

        Public Property CST_PIS As String

        Public Property VL_BC_PIS_TOT As String

        Public Property VL_BC_PIS_CUM As String

        Public Property VL_BC_PIS_NC As String

        Public Property VL_BC_PIS As String

        Public Property QUANT_BC_PIS_TOT As String

        Public Property QUANT_BC_PIS As String

        Public Property DESC_CRED As String

        Public Property COD_FILIAL As String

#End Region

    End Class

    ''' <summary>
    ''' Adjustment record held as the single RegM100.M110 child.
    ''' </summary>
    <ComClass()>
    Public Class RegM110

#Region "Propriedades do Registro M110"

        Public ReadOnly Property REG As String
            Get
                Return "M110"
            End Get
        End Property

        Public Property IND_AJ As String

        Public Property VL_AJ As String

        Public Property COD_AJ As String

        Public Property NUM_DOC As String

        Public Property DESCR_AJ As String

        ''' <summary>
        ''' Stored as text, so no date format is enforced here.
        ''' </summary>
        Public Property DT_REF As String

#End Region

    End Class

End Namespace
