Imports PisCofins.PisCofins.Registros

''' <summary>
''' Filter state of one C010 in GerarArquivoTexto_Todos_Blocos: its C100 notes
''' (COD_FILIAL_INICIAL), the items of the current note (CodNfTemp) and the C405/C481/C485
''' lines of the current C400 (COD_FILIAL_FINAL).
''' </summary>
Public Class cRefC100
    Public Property COD_FILIAL_INICIAL As String
    Public Property COD_FILIAL_FINAL As String
    Public Property CodNfTemp As String

    Public Function ExeFiltro(ByVal Reg As RegC100) As Boolean
        Return Reg.COD_FILIAL = COD_FILIAL_INICIAL
    End Function

    Public Function ExeFiltro170(ByVal Reg As RegC170) As Boolean
        Return Reg.CodNf = CodNfTemp
    End Function

    Public Function ExeFiltroC400(ByVal Reg As RegC405) As Boolean
        Return Reg.COD_ID = COD_FILIAL_FINAL
    End Function

    Public Function ExeFiltroC400(ByVal Reg As RegC481) As Boolean
        Return Reg.COD_ID = COD_FILIAL_FINAL
    End Function

    Public Function ExeFiltroC400(ByVal Reg As RegC485) As Boolean
        Return Reg.COD_ID = COD_FILIAL_FINAL
    End Function
End Class
