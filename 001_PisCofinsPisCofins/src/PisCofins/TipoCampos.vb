Imports PisCofins.PisCofins
Namespace Global.PisCofins
''' <summary>
''' Types of the query parameters (Parametros) that RetornaRegistro binds.
''' </summary>
Public Enum TipoCampos
    NumeroInt
    TextoStr
    Data
    NumeroCur
End Enum
End Namespace
