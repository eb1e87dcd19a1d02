' Holds one M200 record and its M205 children as String properties; Option Strict blocks implicit
' conversions in this file. RegM200 carries four child lists, and only RegM205 is defined here.
' Each list is Nothing until a caller assigns it. No total is checked against or derived from the
' children.
Option Explicit On
Option Strict On

Namespace Registros

    <ComClass()>
    Public Class RegM200

#Region "Construtor"

        'Implementação da sumarizaçao do calculo de créditos provenientes da apuração não cumulativa

#End Region

#Region "Propriedades do Registro M200"

        ''' <summary>
        ''' Fixed record code with no setter.
        ''' </summary>
        Public ReadOnly Property REG As String
            Get
                Return "M200"
            End Get
        End Property

        ''' <summary>
        ''' Totals are kept as raw strings and are not derived from the child lists.
        ''' </summary>
        Public Property VL_TOT_CONT_NC_PER As String

        Public Property VL_TOT_CRED_DESC As String

        Public Property VL_TOT_CRED_DESC_ANT As String

        Public Property VL_TOT_CONT_NC_DEV As String

        Public Property VL_RET_NC As String

        Public Property VL_OUT_DED_NC As String

        Public Property VL_CONT_NC_REC As String

        Public Property VL_TOT_CONT_CUM_PER As String

        Public Property VL_RET_CUM As String

        Public Property VL_OUT_DED_CUM As String

        Public Property VL_CONT_CUM_REC As String

        Public Property VL_TOT_CONT_REC As String

        Public Property COD_FILIAL As String

        'Informações Complementares
        Public Property M205 As List(Of RegM205)

        ''' <summary>
        ''' The M210, M220 and M620 lists follow the same rule as M205: they are Nothing until
        ''' assigned.
        ''' </summary>
        Public Property M210 As List(Of RegM210)

        Public Property M220 As List(Of RegM220)

        Public Property M620 As List(Of RegM620)

#End Region

    End Class

    ''' <summary>
    ''' Child record collected in RegM200.M205.
    ''' </summary>
    <ComClass()>
    Public Class RegM205

#Region "Propriedades do Registro M205"

        Public ReadOnly Property REG As String
            Get
                Return "M205"
            End Get
        End Property

        ''' <summary>
        ''' Kept as a String even though it names a field number, so no numeric range is checked.
        ''' </summary>
        Public Property NUM_CAMPO As String

        Public Property COD_REC As String

        Public Property VL_DEBITO As String

#End Region

    End Class

End Namespace
