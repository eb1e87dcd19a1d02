Partial Module Dados
    Public Sub Notas_Bloco_A(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Cgc As String, ByVal Regime As Integer)
        Throw New NotImplementedException("Notas_Bloco_A: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub Notas_Bloco_C_100(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Modo As Integer)
        Throw New NotImplementedException("Notas_Bloco_C_100: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub Notas_Bloco_C_100_NFC_e(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal RetiraSat As Integer, ByVal IncluiSat As Integer)
        Throw New NotImplementedException("Notas_Bloco_C_100_NFC_e: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub Notas_Bloco_C_180(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_C_180: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub Notas_Bloco_C_190(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_C_190: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub RegistrosECF_C400(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistrosECF_C400: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub RegistrosECF_C490(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("RegistrosECF_C490: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub Notas_Bloco_C_500(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_C_500: issue 5 (Gerar, part 2)")
    End Sub
    Public Sub Notas_Bloco_C_860(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_C_860: issue 5 (Gerar, part 2)")
    End Sub
End Module
