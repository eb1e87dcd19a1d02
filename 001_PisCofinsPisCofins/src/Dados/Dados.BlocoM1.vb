Partial Module Dados
    Public Sub RegistrosM100_M500(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistrosM100_M500: issue 7 (Gerar, part 4)")
    End Sub
    Public Sub RegistroM200(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistroM200: issue 7 (Gerar, part 4)")
    End Sub
    Public Sub RegistroM400(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistroM400: issue 7 (Gerar, part 4)")
    End Sub
    Public Sub RegistroM600(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistroM600: issue 7 (Gerar, part 4)")
    End Sub
    Public Sub RegistroM800(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistroM800: issue 7 (Gerar, part 4)")
    End Sub
    Public Sub Registro1100(ByVal GrupoEcon As Integer, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Registro1100: issue 7 (Gerar, part 4)")
    End Sub
    Public Sub Registro1500(ByVal GrupoEcon As Integer, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Registro1500: issue 7 (Gerar, part 4)")
    End Sub
End Module
