Partial Module Dados
    Public Sub Notas_Bloco_D_100(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_D_100: issue 6 (Gerar, part 3)")
    End Sub
    Public Sub Notas_Bloco_D_500(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_D_500: issue 6 (Gerar, part 3)")
    End Sub
    Public Sub Notas_Bloco_F_100(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_F_100: issue 6 (Gerar, part 3)")
    End Sub
    Public Sub Notas_Bloco_F_120(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Throw New NotImplementedException("Notas_Bloco_F_120: issue 6 (Gerar, part 3)")
    End Sub
End Module
