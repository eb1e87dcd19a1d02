' Three public module-level values, shared across the program as global state.
Imports PisCofins.PisCofins
Namespace Global.PisCofins
Module ModuleVariaveis
    Public IndexVetConexao As Long
    Public Nm_Ambiente As String
    Public Tp_Cn As Integer
End Module
End Namespace
