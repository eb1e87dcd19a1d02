Imports PisCofins.PisCofins
Imports System.Security.Cryptography

Namespace Global.PisCofins
''' <summary>
''' Holds global session values and shared helpers. RetornaIni and GravaIni read and write settings
''' in an INI file located through DirWin. Crypt2 and DeCrypt2 shift each character by an offset
''' that depends on its position. EnterP is meant to be called from KeyPress handlers.
''' </summary>
Module Variaveis
    Public Sistema As String = ""
    Public UserLog As Short = 0
    Public NomeUserLog As String = ""
    Public NomeServer As String = ""
    Public Nomebanco As String = ""
    Public Function RetornaIni(ByVal Secao As String, _
                               ByVal Item As String) As String

        Dim PathWin As String
        Dim Valor As String

        PathWin = DirWin()

        Valor = PegaStrDoIni(Secao, Item, (PathWin) & NomeArquivoINI)

        Return Valor

    End Function

    Public Sub GravaIni(ByVal Secao As String, _
                        ByVal Item As String, _
                        ByVal Valor As String)

        Dim PathWin As String

        PathWin = DirWin()

        GravaNoIni(Secao, Item, Valor, (PathWin) & NomeArquivoINI)

    End Sub

    ''' <summary>
    ''' The counter runs 1 to 5 and then 0, so the shift repeats every six characters. somai is
    ''' never assigned, so it stays 0. For example, the first character (counter 1) gets 0 - 5 + 1 =
    ''' -4, so code 65 becomes 61.
    ''' </summary>
    Function Crypt2(ByVal texti As Object) As String
        On Error Resume Next
        Dim asc1 As Integer
        Dim contador As Integer
        Dim somai As Integer
        Dim at As Integer
        Crypt2 = ""
        For i = 1 To Len(texti)
            asc1 = Asc(Mid(texti, i, 1))
            contador = contador + 1
            If contador = 6 Then contador = 0
            at = 0
            If contador = 0 Then at = asc1 - (somai - 2)
            If contador = 1 Then at = asc1 + (somai - 5)
            If contador = 2 Then at = asc1 - (somai - 4)
            If contador = 3 Then at = asc1 + (somai - 2)
            If contador = 4 Then at = asc1 - (somai - 3)
            If contador = 5 Then at = asc1 + (somai - 5)
            at = at + contador
            ' A result of 13 is bumped to 14, so the output never contains a carriage-return
            ' character.
            If at = 13 Then at = at + 1
            Crypt2 = Crypt2 + Chr(at)
        Next
    End Function

    ''' <summary>
    ''' Undoes Crypt2's shift for each position. For the first character it adds 5 and then
    ''' subtracts 1, which turns code 61 back into 65.
    ''' </summary>
    Function DeCrypt2(ByVal texti As Object) As String
        On Error Resume Next
        Dim asc1 As Integer
        Dim contador As Integer
        Dim somai As Integer
        Dim at As Integer
        DeCrypt2 = ""
        For i = 1 To Len(texti)
            asc1 = Asc(Mid(texti, i, 1))
            contador = contador + 1
            If contador = 6 Then contador = 0
            at = 0
            If contador = 0 Then at = asc1 + (somai - 2)
            If contador = 1 Then at = asc1 - (somai - 5)
            If contador = 2 Then at = asc1 + (somai - 4)
            If contador = 3 Then at = asc1 - (somai - 2)
            If contador = 4 Then at = asc1 + (somai - 3)
            If contador = 5 Then at = asc1 - (somai - 5)
            at = at - contador

            DeCrypt2 = DeCrypt2 + Chr(at)
        Next
    End Function
    ''' <summary>
    ''' This String overload is picked whenever the argument is typed String. Char1 holds character
    ''' codes as text, and they are converted implicitly in the comparisons and arithmetic.
    ''' </summary>
    Function DeCrypt2(ByVal Text As String) As String


        Dim Char1 As String
        For Loc As Integer = 1 To Len(Text)
            Char1 = Asc(Mid(Text, Loc, 1))
            ' Worked examples: code 65 is below 129, so it becomes 55 and then 183 after the +128
            ' step. Code 200 becomes 198 and then 70 after -128. Code 130 passes through
            ' unchanged.
            Select Case Char1
                Case 130 : Char1 = 130
                Case Is > 129 : If Char1 + 2 < &HFF Then Char1 = Char1 - 2
                Case Is < 129 : Char1 = Char1 - 10
            End Select
            If Char1 < 128 Then
                Char1 = Char1 + 128
            ElseIf Char1 > 130 Then
                Char1 = Char1 - 128
            End If
            Mid(Text, Loc, 1) = Chr(Char1)
        Next Loc
        Return Text

    End Function

    ''' <summary>
    ''' When Enter is pressed, a Tab is sent to move focus to the next control. Unless
    ''' PermitirLetrasMinusculas is True, the typed character is also replaced with its uppercase
    ''' form.
    ''' </summary>
    Sub EnterP(ByVal o As Object, _
    ByVal e As System.Windows.Forms.KeyPressEventArgs, Optional ByVal PermitirLetrasMinusculas As Boolean = False)
        If e.KeyChar = Convert.ToChar(13) Then SendKeys.Send("{TAB}")
        If PermitirLetrasMinusculas = False Then
            e.KeyChar = CType(e.KeyChar.ToString.ToUpper, Char)
        End If
    End Sub
End Module
End Namespace
