' COM-visible record whose REG always returns D500, holding header fields as strings plus two
' child lists of RegD501 and RegD505 records. The constructor creates both lists, so callers can
' add children at once without a null check. Nothing here ties the children's values to the header
' amounts.
Namespace Registros

    <ComClass()>
    Public Class RegD500

        Public Property CodNf() As String

        ''' <summary>
        ''' Read-only with no setter, so the code cannot be changed per instance.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                REG = "D500"
            End Get
        End Property

        Public Property IND_OPER() As String
        Public Property IND_EMIT() As String
        Public Property COD_PART() As String
        Public Property COD_MOD() As String
        Public Property COD_SIT() As String
        Public Property SER() As String
        Public Property SUBSER() As String
        Public Property NUM_DOC() As String
        Public Property DT_DOC() As String
        Public Property DT_A_P() As String
        ''' <summary>
        ''' Amounts and dates are kept as unparsed strings, so no format or numeric range is checked
        ''' here.
        ''' </summary>
        Public Property VL_DOC() As String
        Public Property VL_DESC() As String
        Public Property VL_SERV() As String
        Public Property VL_SERV_NT() As String
        Public Property VL_TERC() As String
        Public Property VL_DA() As String
        Public Property VL_BC_ICMS() As String
        Public Property VL_ICMS() As String
        Public Property COD_INF() As String
        Public Property VL_PIS() As String
        Public Property VL_COFINS() As String
        Public Property VL_PIS_ST() As String
        Public Property VL_COFINS_ST() As String
        Public Property CHV_NFE() As String
        Public Property COD_FILIAL() As String


        Public Property D501() As System.Collections.Generic.List(Of Registros.RegD501)
        Public Property D505() As System.Collections.Generic.List(Of Registros.RegD505)

        ' A creatable COM class must have a Public Sub New() 
        ' with no parameters, otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            MyBase.New()
            ' Replaces any list set earlier; if D501 or D505 is later set to Nothing, adding to it
            ' will throw.
            D501 = New System.Collections.Generic.List(Of Registros.RegD501)
            D505 = New System.Collections.Generic.List(Of Registros.RegD505)

        End Sub

    End Class

End Namespace
