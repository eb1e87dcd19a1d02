Imports System.Data.SqlClient
Imports System.Threading

''' <summary>
''' Test harness: runs the program's form on one UI thread, closes its message boxes (keeping
''' their texts in Mensagens) and loads test data into the SQL Server stand-in that test.sh
''' started and that %WINDIR%\siga2.ini names.
''' </summary>
Public Module Harness
    Public ReadOnly Mensagens As New List(Of String)
    ''' <summary>Row that the database selection grid is clicked on when it opens (-1: closed unpicked).</summary>
    Public LinhaBanco As Integer = -1
    Private Marshal As Control
    Private Vigia As System.Windows.Forms.Timer
    Private Aberto As Boolean

    Public ReadOnly Property Form As FRM_PISCOFINS
        Get
            Return Global.PisCofins.PisCofins.My.MyProject.Forms.FRM_PISCOFINS
        End Get
    End Property

    ''' <summary>Runs the action on the UI thread and rethrows what it throws.</summary>
    Public Sub UI(ByVal Acao As Action)
        If Marshal Is Nothing Then
            Dim Pronto As New ManualResetEvent(False)
            Dim T As New Thread(Sub()
                                    Marshal = New Control()
                                    Marshal.CreateControl()
                                    Vigia = New System.Windows.Forms.Timer With {.Interval = 100}
                                    AddHandler Vigia.Tick, AddressOf FechaDialogos
                                    Vigia.Start()
                                    Pronto.Set()
                                    Application.Run()
                                End Sub)
            T.IsBackground = True
            T.SetApartmentState(ApartmentState.STA)
            T.Start()
            Pronto.WaitOne()
        End If
        Dim Erro As Exception = Nothing
        Marshal.Invoke(New MethodInvoker(Sub()
                                             Try
                                                 Acao()
                                             Catch ex As Exception
                                                 Erro = ex
                                             End Try
                                         End Sub))
        If Erro IsNot Nothing Then Throw New Exception(Erro.Message & " " & String.Join(" | ", Mensagens), Erro)
    End Sub

    Private Sub FechaDialogos(ByVal sender As Object, ByVal e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If F.GetType().Name = "MessageBoxForm" Then
                Mensagens.Add(CStr(F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F)))
                F.DialogResult = DialogResult.OK
            ElseIf TypeOf F Is PRC_SELECIONA_BANCO AndAlso F.Visible Then
                Dim Grid = DirectCast(F, PRC_SELECIONA_BANCO).GridBanco
                If LinhaBanco >= 0 Then
                    GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid, {New DataGridViewCellEventArgs(0, LinhaBanco)})
                Else
                    F.Close()
                End If
            End If
        Next
    End Sub

    ''' <summary>Shows the main form once (its Load connects through siga2.ini and fills the lists).</summary>
    Public Sub AbreForm()
        If Not Aberto Then UI(Sub() Form.Show())
        Aberto = True
    End Sub

    ''' <summary>Empties every table of db/schema.sql, so that a test sees only the rows it inserts.</summary>
    Public Sub LimpaBanco()
        Dim Schema = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../db/schema.sql"))
        For Each M As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Schema, "CREATE TABLE (\w+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Exec("DELETE FROM " & M.Groups(1).Value)
        Next
    End Sub

    ''' <summary>
    ''' Runs Gera on the UI thread for the period, with a fresh RegSped, counters at zero and a new
    ''' file as Util.arquivo, and returns the lines written.
    ''' </summary>
    Public Function Escreve(ByVal Ini As String, ByVal DtFim As String, ByVal Gera As Action(Of SpedPisCofins)) As String()
        Dim Caminho = IO.Path.GetTempFileName()
        UI(Sub()
               Form.MSK_DT_INI.Text = Ini : Form.MSK_DT_FIM.Text = DtFim
               Util.arquivo = New IO.StreamWriter(Caminho, False, Text.Encoding.ASCII)
               RegSped = New Escrituracao_PisCofins_Digital()
               CodCta = "" : contadorC491 = 0 : ContadorC495 = 0
               ContadorM200 = 0 : Contador1100 = 0 : Contador1500 = 0
               Gera(New SpedPisCofins())
               Util.arquivo.Close()
           End Sub)
        Return IO.File.ReadAllLines(Caminho)
    End Function

    ''' <summary>
    ''' A file's own counts: each block's x990 (9990 too) equals its lines, block 9 has one 9900 row
    ''' a record type with the count written, and 9999 equals the file's lines.
    ''' </summary>
    Public Sub ConfereContagens(ByVal Linhas As String())
        For Each Bloco In Linhas.Select(Function(l) l(1)).Distinct()
            Assert.Contains("|" & Bloco & "990|" & Linhas.Count(Function(l) l(1) = Bloco) & "|", Linhas)
        Next
        Dim Escritas = Linhas.GroupBy(Function(l) l.Split("|"c)(1)).Select(Function(g) "|9900|" & g.Key & "|" & g.Count() & "|")
        Assert.Equal(Escritas.OrderBy(Function(l) l), Linhas.Where(Function(l) l.StartsWith("|9900|")).OrderBy(Function(l) l))
        Assert.Equal("|9999|" & Linhas.Length & "|", Linhas.Last())
    End Sub

    ''' <summary>Runs SQL statements (separated by ";") on the database of siga2.ini.</summary>
    Public Sub Exec(ByVal Sql As String)
        If Cn Is Nothing OrElse Cn.State <> ConnectionState.Open Then UI(Sub() AbreConexaoNew(Cn))
        Using Cmd As New SqlCommand(Sql, Cn)
            Cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module
