Option Explicit On
Option Strict On
Namespace Registros
''' <summary>
''' 	<para>
''' REGISTRO F139: PROCESSOS JUDICIAIS
'''  Este registro deve ser preenchido quando a pessoa jurídica detiver decisões judiciais que 
''' somente tenham reconhecido o direito ao crédito previsto nos
''' arts. 3º e 15 da Lei nº 10.637/2003, e arts. 3º e 15 da Lei nº 10.833/2003.
'''  Devem ser apresentados tantos registros quantas forem as decisões judiciais que tenham sido proferidas. 
''' A transferência para a Efd Contribuições dos créditos constantes
''' desse registro somente ocorrerá após o trânsito em julgado.
''' </para>
''' </summary>
    <ComClass()>
    Public Class RegF139
        ''' <summary>
        ''' Tipo do Registro
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                ' This is a read-only constant, so the type code cannot drift from the class.
                Return "F139"
            End Get
        End Property
        ''' <summary>
        ''' Both fields are plain strings with no format check, and an unset one stays Nothing.
        ''' </summary>
        Public Property NUM_PROC() As String
        Public Property IND_PROC() As String
    End Class
End Namespace
