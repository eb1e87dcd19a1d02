Imports PisCofins.PisCofins
Namespace Global.PisCofins
''' <summary>
''' Wraps Windows API calls that read and write INI values by section and key, and adds helpers that
''' return the Windows directory and show a critical message box. Variaveis combines PegaStrDoIni
''' and GravaNoIni with DirWin, so its INI reads and writes go to a file under the Windows
''' directory.
''' </summary>
Module MdApi
    Private Const MAX_PATH = 255&

    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Int32
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Long) As Long

    Public Function PegaStrDoIni(ByVal Secao As String, _
                                 ByVal Item As String, _
                                 ByVal ArqIni As String) As String

        Dim R As Long
        Dim Buffer As String
        Dim STRNULL As String
        Buffer = Space(1024)
        STRNULL = ""
        ' The API returns the number of characters it copied into the 1024-space buffer, so Left
        ' keeps only the value. A missing key falls back to the empty default and returns 0, which
        ' gives an empty string.
        R = GetPrivateProfileString(Secao, Item, STRNULL, Buffer, 1024, ArqIni)
        PegaStrDoIni = Left(Buffer, R)

    End Function
    Public Sub GravaNoIni(ByVal Secao As String, _
                          ByVal Item As String, _
                          ByVal V As String, _
                          ByVal NomeINI As String)

        ' The API's return value is discarded, so callers cannot tell whether the write succeeded.
        WritePrivateProfileString(Secao, Item, V, NomeINI)

    End Sub
    Public Function DirWin() As String
        Dim DiretorioWindows As String
        DiretorioWindows = Environment.GetEnvironmentVariable("WINDIR").ToString
        Return DiretorioWindows
    End Function

    Public Sub Critica(ByVal Msg As String)
        ' The caption is the global Sistema followed by " Advertencia", so an empty Sistema still
        ' leaves a leading space.
        MsgBox(Msg, vbCritical, Sistema + " Advertencia")
    End Sub
End Module
End Namespace
