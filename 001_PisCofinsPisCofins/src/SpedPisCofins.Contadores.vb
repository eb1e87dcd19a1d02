' The partial SpedPisCofins class counts the lines it emits per record type in RsTemp, for the
' 9900 block. It also resets its per-block counters through Clear and saves a text to a monthly
' file under C:\SpedPisCofins. Util opens one shared ISO-8859-1 writer per branch and period and
' exposes it through arquivo. CriaArquivo must run before SalvarArquivo, which flushes that
' writer.
Imports PisCofins.PisCofins
Imports System.IO
Imports PisCofins.PisCofins.Dados
Imports PisCofins.PisCofins.Registros
Partial Public Class SpedPisCofins

    Private RsTemp As DataTable = New DataTable("Registros")

    Private ContadorRegistro0 As Integer = 0
    Private ContadorRegistroA As Integer = 0
    Private ContadorRegistroC As Integer = 0
    Private ContadorRegistroD As Integer = 0
    Private ContadorRegistroF As Integer = 0
    Private ContadorRegistroM As Integer = 0
    Private ContadorRegistro1 As Integer = 0
    Private ContadorRegistro9 As Integer = 0

    Public Sub New()
        RsTemp.Dispose()
        With RsTemp
            ' Reg always holds "9900", REG_BLC holds the counted record type and QTD_REG_BLC holds
            ' its count.
            .Columns.Add("Reg", System.Type.GetType("System.String")).MaxLength = 4
            .Columns.Add("REG_BLC", System.Type.GetType("System.String")).MaxLength = 20
            .Columns.Add("QTD_REG_BLC", System.Type.GetType("System.Single"))
        End With
    End Sub

    Private Sub SalvarArquivo(ByVal Texto As String)

        Dim Arquivo As System.IO.StreamWriter
        Dim DtFim As String = ""

        DtFim = FRM_PISCOFINS.MSK_DT_FIM.Text

        If System.IO.Directory.Exists("c:" & "\SpedPisCofins") = False Then
            System.IO.Directory.CreateDirectory("c:" & "\SpedPisCofins")
        End If
        Dim CaminhoLocal As String = "C:" & "\SpedPisCofins\SpedPisCofins "
        ' DateTime.Parse reads the form's end date in the current culture and throws on unparsable
        ' text; month 3 gives "SpedPisCofins 03" followed by the four-digit year and ".txt".
        Dim Arquivo_teste As String = CaminhoLocal & DateTime.Parse(DtFim).Month.ToString("00") & DateTime.Parse(DtFim).Year.ToString("0000") & ".txt"

        ' Dir returns the file name only if the file exists, and deleting it makes the append-mode
        ' writer below start empty.
        If Microsoft.VisualBasic.FileSystem.Dir(Arquivo_teste, FileAttribute.Archive) <> "" Then
            Microsoft.VisualBasic.FileSystem.Kill(Arquivo_teste)
        End If

        ' Latin-1 (ISO-8859-1), the SPED files' encoding, keeps accented characters.
        Arquivo = New System.IO.StreamWriter(Arquivo_teste, True, System.Text.Encoding.GetEncoding("ISO-8859-1"))

        ' Writes the shared writer's buffered lines to disk, and throws if CriaArquivo has not yet
        ' assigned it.
        Util.arquivo.Flush()
        Arquivo.Write(Texto)
        Arquivo.Close()

    End Sub

    Public Sub Clear()
        RsTemp.Clear()
        ContadorRegistro0 = 0
        ContadorRegistroA = 0
        ContadorRegistroC = 0
        ContadorRegistroD = 0
        ContadorRegistroF = 0
        ContadorRegistroM = 0
        ContadorRegistro1 = 0
        ContadorRegistro9 = 0
    End Sub

    ''' <summary>
    ''' Adds one line of the record type Reg to its 9900 row in RsTemp; the first line makes the row
    ''' with 1.
    ''' </summary>
    Private Sub SomaRegistro9900(ByVal Reg As String)
        ' Calls with "C100", "C100" and "C170" leave two rows: C100 with 2 and C170 with 1.
        Dim VrRows As DataRow() = RsTemp.Select("REG_BLC ='" & Reg.Trim & "'")
        If VrRows.Length = 0 Then
            Dim LinDados As DataRow = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = Reg.Trim
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)
        Else
            ' The column holds Single, so this late-bound addition on an Object item stores the
            ' incremented number back.
            VrRows(0)("QTD_REG_BLC") += 1
        End If
    End Sub

End Class

Namespace Global.PisCofins
    Public Class Util
        Private Shared Arq As StreamWriter
        Shared Sub CriaArquivo(ByVal Data As String, ByVal StrFilial As String)

            ' Off Windows "\" is no separator: there the path becomes the folder C:/SpedPisCofins of the
            ' working directory.
            Dim Pasta As String = ("C:" & "\SpedPisCofins").Replace("\"c, Path.DirectorySeparatorChar)
            If System.IO.Directory.Exists(Pasta) = False Then
                System.IO.Directory.CreateDirectory(Pasta)
            End If

            ' The branch text is lowercased and followed by "_MM_YYYY".
            Dim LocalArquivo As String = "C:\SpedPisCofins\SpedContribuicoes_" & LCase(StrFilial) & "_" & DateTime.Parse(Data).Month.ToString("00") & "_" & DateTime.Parse(Data).Year.ToString("0000") & ".txt"
            ' Dropping "/" removes slashes from the branch text, so "AB/01" becomes "ab01".
            LocalArquivo = LocalArquivo.Replace("/", "").Replace("\"c, Path.DirectorySeparatorChar)

            If Microsoft.VisualBasic.FileSystem.Dir(LocalArquivo, FileAttribute.Archive) <> "" Then
                Microsoft.VisualBasic.FileSystem.Kill(LocalArquivo)
            End If

            ' The writer stays open in Arq for later callers.
            Arq = New StreamWriter(LocalArquivo, True, System.Text.Encoding.GetEncoding("ISO-8859-1"))


        End Sub

        ''' <summary>
        ''' The setter replaces the writer without closing the previous one.
        ''' </summary>
        Public Shared Property arquivo() As StreamWriter
            Get
                Return Arq
            End Get
            Set(ByVal value As StreamWriter)
                Arq = value
            End Set
        End Property
    End Class
End Namespace
