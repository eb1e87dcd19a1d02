Imports PisCofins.PisCofins
Namespace Global.PisCofins
''' <summary>
''' Field type codes used when writing the export's fields.
''' </summary>
Public Enum TipoCampos
    NumeroInt
    TextoStr
    Data
    NumeroCur
End Enum
End Namespace
