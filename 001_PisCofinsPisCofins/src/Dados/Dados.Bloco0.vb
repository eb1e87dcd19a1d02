Partial Module Dados
    Public Sub PesquisaRegistros(ByVal DtIni As Date, ByVal DtFim As Date, ByVal CodFil As String, ByVal Modo As Integer)
        Throw New NotImplementedException("PesquisaRegistros: issue 4 (Gerar, part 1)")
    End Sub
    Public Function BuscaFiliaisAgrupadas(ByVal Cgc As String) As String
        Throw New NotImplementedException("BuscaFiliaisAgrupadas: issue 4 (Gerar, part 1)")
    End Function
    Public Sub Empresa(ByVal CodEmp As Integer, ByVal DtFim As Date, ByVal CodFil As String)
        Throw New NotImplementedException("Empresa: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub Contabilista(ByVal CodEmp As Integer)
        Throw New NotImplementedException("Contabilista: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub Estabelecimentos(ByVal CodEmp As Integer, ByVal CodFil As Integer, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Estabelecimentos: issue 4 (Gerar, part 1)")
    End Sub
    Public Function Clientes(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Modo As Integer, ByVal Regime As Integer) As DataSet
        Throw New NotImplementedException("Clientes: issue 4 (Gerar, part 1)")
    End Function
    Public Sub Natureza(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Regime As Integer)
        Throw New NotImplementedException("Natureza: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub Produtos(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Modo As Integer, ByVal Regime As Integer, Optional ByVal RetiraSat As Integer = 0, Optional ByVal IncluiSat As Integer = 0)
        Throw New NotImplementedException("Produtos: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub Informacao_Complementar_0450(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Informacao_Complementar_0450: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub PlanoCntContabeis(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Regime As Integer)
        Throw New NotImplementedException("PlanoCntContabeis: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub GeraRegistro0900(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("GeraRegistro0900: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub Finalizadoras()
        Throw New NotImplementedException("Finalizadoras: issue 4 (Gerar, part 1)")
    End Sub
    Public Sub ValorContador(ByVal Inicio As Integer, ByVal Fim As Integer)
        Throw New NotImplementedException("ValorContador: issue 4 (Gerar, part 1)")
    End Sub
End Module
