Imports PisCofins.PisCofins.Registros

''' <summary>
''' Predicates that block C's writer passes to Where. The writer sets IDFILIAL for each C010,
''' CodNf for each C100 and IDFILIALC400 for each C400 before the filtered loop enumerates.
''' </summary>
Public Module FilterC
    Public Property IDFILIAL As String
    Public Property CodNf As String
    Public Property IDFILIALC400 As String

    Public Function VerificaCOD_FILIAL(ByVal Reg As RegC100) As Boolean
        Return Reg.COD_FILIAL = IDFILIAL
    End Function

    Public Function VerificaNota(ByVal Reg As RegC110) As Boolean
        Return Reg.CodNf = CodNf
    End Function

    Public Function VerificaNota(ByVal Reg As RegC175) As Boolean
        Return Reg.CodNf = CodNf
    End Function

    Public Function VerificaNota_Item_Seq(ByVal Reg As RegC170) As Boolean
        Return Reg.CodNf = CodNf
    End Function

    Public Function VerificaC400(ByVal Reg As RegC405) As Boolean
        Return Reg.COD_ID = IDFILIALC400
    End Function

    Public Function VerificaC405(ByVal Reg As RegC481) As Boolean
        Return Reg.COD_ID = IDFILIALC400
    End Function

    Public Function VerificaC405(ByVal Reg As RegC485) As Boolean
        Return Reg.COD_ID = IDFILIALC400
    End Function
End Module
