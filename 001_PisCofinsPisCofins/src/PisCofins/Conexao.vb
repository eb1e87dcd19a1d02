Imports PisCofins.PisCofins
Imports System.Globalization
Imports System.Data.SqlClient

Namespace Global.PisCofins
''' <summary>
''' Everything here shares module state: Cn is the one connection that all query helpers use, the
''' open routines fill the SQL-dialect fields that the date helpers read, and the query helpers call
''' AbreConexao again to rebuild Cn whenever a query fails on a closed or broken connection.
''' </summary>
Module Conexao

    ''' <summary>
    ''' Module-level datasets; the RetornaRegistro overloads take a ByRef parameter also named Rs,
    ''' which shadows this field inside them.
    ''' </summary>
    Public Rs As New DataSet
    Public Rs2 As New DataSet
    Public MTZ_Pesquisa As Array
    Public MTZ_Formato As Array
    ''' <summary>
    ''' Starts as Nothing; AbreConexaoNew or AbreConexao must assign and open it before any query
    ''' helper runs, since they call Cn.BeginTransaction or Cn.ExecuteReader directly.
    ''' </summary>
    Public Cn As SqlConnection = Nothing
    ''' <summary>
    ''' Sql is overwritten by the first RetornaRegistro overload, ValorcampoTabela, Retorna_Data and
    ''' Retorna_Hora, so it only ever holds the most recent text; the other two RetornaRegistro
    ''' overloads take a parameter named Sql that shadows it, as the Criterio parameter shadows
    ''' Criterio.
    ''' </summary>
    Public Criterio As String = "", Sql As String = "", g As String = ""
    Public VetCampos() As String, VetValores() As String
    'Variáveis para diferentes bases
    Public NomeArquivoINI As String = "\siga2.ini"
    ''' <summary>
    ''' Set per database type by the open routines: ChrData and ChrHora delimit date and time
    ''' literals, ChrConcat is the string concatenation operator, and FormData is the date pattern
    ''' from the INI file.
    ''' </summary>
    Public ChrData As String = "", UserName As String = "", TipoDB As String = "", ChrHora As String = "", FormData As String = "", ChrConcat As String = ""
    ''' <summary>
    ''' Receives the connection string of the last successful open so other code can reuse it.
    ''' </summary>
    Public strConexaoAtiva As String = ""


    ''' <summary>
    ''' Reads the "Banco de Dados" section of the INI file, where each key may list several
    ''' connections separated by "×". With two or more entries the user picks one in
    ''' PRC_SELECIONA_BANCO. With a single entry, entry 0 is used. Returns False when nothing is
    ''' picked or the database type is unknown. Returns True with Cnn open otherwise. Any exception
    ''' shows the full error text and ends the application.
    ''' </summary>
    Public Function AbreConexaoNew(ByRef Cnn As SqlConnection) As Boolean
        Dim NomeBanco, NomeServer As String
        Dim Banco, Servidor, Senha As String
        Dim strConexao As String
        Dim TpConexao As Integer
        Dim User_Name As String
        Dim Password As String
        Dim CriptoCheck As Byte

        Try
            ' Preset to True so that every path not explicitly clearing it reports success.
            AbreConexaoNew = True

            Dim PathNomeArquivoINI As String = ""
            PathNomeArquivoINI = DirWin()

            If Dir(PathNomeArquivoINI & NomeArquivoINI, FileAttribute.Archive) = "" Then
                Cursor.Current = Cursors.WaitCursor
            End If

            Sistema = "Gestão"
            Cursor.Current = Cursors.WaitCursor

            ' Whatever the file check did to the cursor, it ends at Default before the INI is
            ' read.
            Cursor.Current = Cursors.Default

            ' Compared in upper case below, so "sql server" and "SQL Server" select the same
            ' branch.
            TipoDB = PegaStrDoIni("Banco de Dados", "Nome", PathNomeArquivoINI & NomeArquivoINI)


            ' Position i in every one of these arrays describes the same connection, so the INI
            ' lists must be in the same order; for example Servidor "srvA×srvB" gives two entries
            ' and leads to the selection dialog.
            Dim Server() As String = Split(PegaStrDoIni("Banco de Dados", "Servidor", PathNomeArquivoINI & NomeArquivoINI), "×")
            Dim VetNomeBanco() As String = Split(PegaStrDoIni("Banco de Dados", "Arquivo Dados", PathNomeArquivoINI & NomeArquivoINI), "×")
            Dim Ambiente() As String = Split(PegaStrDoIni("Banco de Dados", "Ambiente", PathNomeArquivoINI & NomeArquivoINI), "×")
            Dim VetUsername() As String = Split(PegaStrDoIni("Banco de Dados", "User Name", PathNomeArquivoINI & NomeArquivoINI), "×")
            Dim VetPassword() As String = Split(PegaStrDoIni("Banco de Dados", "Password", PathNomeArquivoINI & NomeArquivoINI), "×")
            Dim VetTpConexao() As String = Split(PegaStrDoIni("Banco de Dados", "Conexao", PathNomeArquivoINI & NomeArquivoINI), "×")
            Dim TpSecurity() As String = Split(PegaStrDoIni("Banco de Dados", "Security", PathNomeArquivoINI & NomeArquivoINI), "×")

            ' -1 means no row chosen; if it is still -1 after the dialog closes, the function
            ' aborts with False.
            IndexVetConexao = -1

            ' UBound > 0 means at least two entries; a single entry goes to the Else branch and is
            ' used without asking.
            If UBound(Server) > 0 Then
                For i As Long = 0 To UBound(Server)
                    ' The grid shows server and database decrypted when that entry's Security
                    ' value is 1; the string-to-1 comparison relies on VB implicit conversion.
                    ' User name, password and the flag are passed as stored.
                    PRC_SELECIONA_BANCO.GridBanco.Rows.Add(IIf(TpSecurity(i) = 1, DeCrypt(Server(i)), Server(i)), IIf(TpSecurity(i) = 1, DeCrypt(VetNomeBanco(i)), VetNomeBanco(i)), VetUsername(i), VetPassword(i), TpSecurity(i))
                Next

                PRC_SELECIONA_BANCO.ShowDialog()

                If IndexVetConexao = -1 Then
                    Critica("Nenhum banco foi selecionado. A aplicação será finalizada.")
                    AbreConexaoNew = False
                    Exit Function
                Else
                    ' All values come from the same index the dialog chose, which is why the INI
                    ' lists must line up.
                    NomeServer = Server(IndexVetConexao)
                    NomeBanco = VetNomeBanco(IndexVetConexao)
                    Nm_Ambiente = Ambiente(IndexVetConexao)
                    User_Name = VetUsername(IndexVetConexao)
                    Password = VetPassword(IndexVetConexao)
                    Tp_Cn = VetTpConexao(IndexVetConexao)
                    CriptoCheck = Val(TpSecurity(IndexVetConexao))

                    ' With Security 1, the four credentials are replaced by their decrypted forms
                    ' and the database name is trimmed after decryption; Ambiente and Tp_Cn are
                    ' never decrypted.
                    If CriptoCheck = 1 Then
                        Password = DeCrypt(VetPassword(IndexVetConexao))
                        User_Name = DeCrypt(VetUsername(IndexVetConexao))
                        NomeBanco = Trim(DeCrypt(VetNomeBanco(IndexVetConexao)))
                        NomeServer = DeCrypt(Server(IndexVetConexao))
                    End If
                End If
            Else
                ' Each read is guarded on the array having an element 0.
                If UBound(Server) > -1 Then NomeServer = Server(0)
                If UBound(VetNomeBanco) > -1 Then NomeBanco = Trim(VetNomeBanco(0))
                If UBound(Ambiente) > -1 Then Nm_Ambiente = Trim(Ambiente(0))
                If UBound(VetUsername) > -1 Then User_Name = VetUsername(0)
                If UBound(VetPassword) > -1 Then Password = VetPassword(0)
                If UBound(VetTpConexao) > -1 Then
                    ' An empty Conexao value defaults Tp_Cn to 0.
                    Tp_Cn = IIf(VetTpConexao(0) = "", 0, VetTpConexao(0))
                Else
                    Tp_Cn = 0
                End If
                If UBound(TpSecurity) > -1 Then
                    CriptoCheck = Val(TpSecurity(0))
                Else
                    CriptoCheck = 0
                End If

                If CriptoCheck = 1 Then
                    Password = DeCrypt(VetPassword(0))
                    User_Name = DeCrypt(VetUsername(0))
                    NomeBanco = Trim(DeCrypt(VetNomeBanco(0)))
                    NomeServer = DeCrypt(Server(0))
                End If
            End If

            Dim DataDBase As String

            DataDBase = PegaStrDoIni("Banco de Dados", "Data Banco", PathNomeArquivoINI & NomeArquivoINI)
            ' In .NET format strings lowercase mm means minutes and MM means months, so
            ' "dd/mm/yyyy" from the INI becomes "dd/MM/yyyy".
            DataDBase = DataDBase.Replace("mm", "MM")

            ' Each branch picks a connection string and the SQL dialect tokens: quote-delimited
            ' dates with + concatenation for DB2 and SQL Server, # dates with & for Access, and
            ' quotes with || for Oracle, InterBase and PostgreSQL.
            Select Case UCase(TipoDB)
                Case "DB2"
                    strConexao = "DRIVER={IBM DB2 ODBC DRIVER};DSN=SoldenorSys;UID=DBA;DBALIAS=SoldenorSys;PWD=<password>"
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "+"
                Case "SQL SERVER"
                    ' MultipleActiveResultSets=True lets several result sets stay open at once on
                    ' the single shared connection.
                    strConexao = "Persist Security Info=False;Initial Catalog=" & NomeBanco & ";User ID=" & User_Name & ";PWD=" & Password & ";Data Source=" & NomeServer & ";MultipleActiveResultSets=True;Application Name=SpedContribuicao;"
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "+"
                Case "ACCESS97"
                    strConexao = "Provider=Microsoft.Jet.OLEDB.3.51;Persist Security Info=False;Data Source=" & Banco
                    ChrData = "#"
                    ChrHora = "#"
                    FormData = DataDBase
                    ChrConcat = "&"
                Case "ACCESS2000"
                    strConexao = "Provider=Microsoft.Jet.OLEDB.4.0;Persist Security Info=False;Data Source=" & Banco
                    ChrData = "#"
                    ChrHora = "#"
                    FormData = DataDBase
                    ChrConcat = "&"
                Case "ORACLE"
                    ' TpConexao picks the provider: 0, 1 and 2 each choose a specific provider
                    ' string, and any other value falls to the ODBC form.
                    If TpConexao = 0 Then
                        strConexao = "Provider=OraOLEDB.Oracle;Data Source=" & Banco & ";User ID=" & UserName & ";Password=" & Senha & ";PLSQLRSet=1;"
                    ElseIf TpConexao = 1 Then
                        strConexao = "Provider=MSDASQL.1;Password=" & Senha & ";Persist Security Info=True;User ID=" & UserName & ";Data Source=" & Banco
                    ElseIf TpConexao = 2 Then
                        strConexao = "Provider=MSDAORA.1;Password=" & Senha & ";User ID=" & UserName & ";Data Source=" & Banco & ";Persist Security Info=True"
                    Else
                        strConexao = "UID=" & UserName & ";PWD=" & Senha & ";DRIVER={MICROSOFT ODBC FOR ORACLE};SERVER=" & Servidor
                    End If
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "||"
                Case "INTERBASE"
                    strConexao = "Provider=SIBPROVI.SIBProvider;Password=<password>;User ID=SYSDBA;Data Source=ibserver.example;Location=C:\InterBase\Bin\;Extended Properties='';Persist Encrypted=True;Encrypt Password=True;Mask Password=True;Cache Authentication=True;Persist Security Info=True;CHARACTER SET='';ROLE=DBA"
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "||"
                Case "POSTGRESQL"


                    strConexao = "SERVER=" & Servidor.ToString & ";DATABASE=" & Banco.ToString & ";USER ID=" + UserName.ToString + ";PASSWORD=" + Senha.ToString + ";"

                    strConexao = "Server=" & Servidor.ToString & ";Port=5432;User Id=" & UserName.ToString & ";Password=" & Senha & ";Database=" & Banco & ";Timeout = 1024; CommandTimeout = 1024; Pooling = False;SyncNotification = True; "

                    strConexao = "Server=localhost;Port=5433;Database=sped;User Id=postgres;Password=<password>;"

                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "||"
                ' An unrecognised or empty type returns False without creating a connection,
                ' leaving Cnn as it was.
                Case Else
                    AbreConexaoNew = False
                    Exit Function
            End Select

            Cnn = New SqlConnection(strConexao)

            strConexaoAtiva = strConexao
            Variaveis.Nomebanco = NomeBanco

            ' A freshly created connection is Closed, so Open runs here; a failure to connect
            ' lands in the Catch.
            If Cnn.State = ConnectionState.Closed Then
                Cnn.Open()
            End If

            Sistema = "Gestão"

        Catch ex As Exception
            ' ToString includes the stack trace; the End below terminates the process, so a caller
            ' never sees False for an exception, only for the two explicit cases above.
            Critica(ex.ToString)
            If Cnn IsNot Nothing Then Cnn.Close()
            End
        End Try
    End Function

    ''' <summary>
    ''' The single-connection form of the open routine: each INI key is read whole, without
    ''' splitting or a selection dialog. The query helpers also call it to rebuild Cn after a closed
    ''' or broken connection, so every reconnect re-reads the INI file. Exceptions end the
    ''' application, as in AbreConexaoNew.
    ''' </summary>
    Public Function AbreConexao(ByRef Cnn As SqlConnection) As Boolean
        Dim TpConexao As Integer
        Dim NomeBanco, NomeServer, strConexao, User_Name, Password As String
        Dim NomeBancoAux, NomeServerAux, PasswordAux As String
        Dim CriptoCheck As Byte

        Try

            AbreConexao = True
            Dim PathNomeArquivoINI As String = ""
            PathNomeArquivoINI = DirWin()

            If Dir(PathNomeArquivoINI & NomeArquivoINI, FileAttribute.Archive) = "" Then
                Cursor.Current = Cursors.WaitCursor
            End If

            Sistema = "Gestão"
            Cursor.Current = Cursors.WaitCursor

            Cursor.Current = Cursors.Default

            TipoDB = PegaStrDoIni("Banco de Dados", "Nome", PathNomeArquivoINI & NomeArquivoINI)
            ' An empty "Tipo Conexão" gives 0; any other text is read a second time and converted
            ' implicitly to Integer.
            TpConexao = IIf(PegaStrDoIni("Banco de Dados", "Tipo Conexão", PathNomeArquivoINI & NomeArquivoINI) = "", 0, PegaStrDoIni("Banco de Dados", "Tipo Conexão", PathNomeArquivoINI & NomeArquivoINI))
            NomeServer = PegaStrDoIni("Banco de Dados", "Servidor", PathNomeArquivoINI & NomeArquivoINI)
            NomeBanco = PegaStrDoIni("Banco de Dados", "Arquivo Dados", PathNomeArquivoINI & NomeArquivoINI)
            ' This assigns the module-level UserName field, not a local, so after the call that
            ' field keeps the raw INI value, encrypted when Security is 1.
            UserName = PegaStrDoIni("Banco de Dados", "User Name", PathNomeArquivoINI & NomeArquivoINI)
            Password = PegaStrDoIni("Banco de Dados", "Password", PathNomeArquivoINI & NomeArquivoINI)
            CriptoCheck = Val(PegaStrDoIni("Banco de Dados", "Security", PathNomeArquivoINI & NomeArquivoINI))

            ' The Aux variables hold the usable credentials, decrypted or not, while NomeServer,
            ' NomeBanco and Password keep the raw INI text; only the SQL Server branch reads the
            ' Aux forms.
            If CriptoCheck = 1 Then
                PasswordAux = DeCrypt(Password)
                User_Name = DeCrypt(UserName)
                NomeServerAux = DeCrypt(NomeServer)
                NomeBancoAux = DeCrypt(NomeBanco)
            Else
                PasswordAux = Password
                User_Name = UserName
                NomeServerAux = NomeServer
                NomeBancoAux = NomeBanco
            End If

            Dim DataDBase As String

            DataDBase = PegaStrDoIni("Banco de Dados", "Data Banco", PathNomeArquivoINI & NomeArquivoINI)
            DataDBase = DataDBase.Replace("mm", "MM")

            ' NomeServer is stored raw while Nomebanco is stored in its decrypted form.
            Variaveis.NomeServer = NomeServer
            Variaveis.Nomebanco = NomeBancoAux

            Select Case UCase(TipoDB)
                Case "DB2"
                    strConexao = "DRIVER={IBM DB2 ODBC DRIVER};DSN=SoldenorSys;UID=DBA;DBALIAS=SoldenorSys;PWD=<password>"
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "+"
                Case "SQL SERVER"
                    strConexao = "Persist Security Info=False;Initial Catalog=" & NomeBancoAux & ";User ID=" & User_Name & ";PWD=" & PasswordAux & ";Data Source=" & NomeServerAux & ";MultipleActiveResultSets=True;Application Name=SpedContribuicao;"

                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "+"
                Case "ACCESS97"
                    strConexao = "Provider=Microsoft.Jet.OLEDB.3.51;Persist Security Info=False;Data Source=" & NomeBanco
                    ChrData = "#"
                    ChrHora = "#"
                    FormData = DataDBase
                    ChrConcat = "&"
                Case "ACCESS2000"
                    strConexao = "Provider=Microsoft.Jet.OLEDB.4.0;Persist Security Info=False;Data Source=" & NomeBanco
                    ChrData = "#"
                    ChrHora = "#"
                    FormData = DataDBase
                    ChrConcat = "&"
                Case "ORACLE"
                    If TpConexao = 0 Then
                        strConexao = "Provider=OraOLEDB.Oracle;Data Source=" & NomeBanco & ";User ID=" & UserName & ";Password=" & Password & ";PLSQLRSet=1;"
                    ElseIf TpConexao = 1 Then
                        strConexao = "Provider=MSDASQL.1;Password=" & Password & ";Persist Security Info=True;User ID=" & UserName & ";Data Source=" & NomeBanco
                    ElseIf TpConexao = 2 Then
                        strConexao = "Provider=MSDAORA.1;Password=" & Password & ";User ID=" & UserName & ";Data Source=" & NomeBanco & ";Persist Security Info=True"
                    Else
                        strConexao = "UID=" & UserName & ";PWD=" & Password & ";DRIVER={MICROSOFT ODBC FOR ORACLE};SERVER=" & NomeServer
                    End If
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "||"
                Case "INTERBASE"
                    strConexao = "Provider=SIBPROVI.SIBProvider;Password=<password>;User ID=SYSDBA;Data Source=ibserver.example;Location=C:\InterBase\Bin\;Extended Properties='';Persist Encrypted=True;Encrypt Password=True;Mask Password=True;Cache Authentication=True;Persist Security Info=True;CHARACTER SET='';ROLE=DBA"
                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "||"

                Case "POSTGRESQL"
                    strConexao = "SERVER=" & NomeServer & ";DATABASE=" & NomeBanco & ";USER ID=" + UserName + ";PASSWORD=" + Password + ";"
                    strConexao = "Server=" & NomeServer & ";Port=5432;User Id=" & UserName & ";Password=" & Password & ";Database=" & NomeBanco & ";Timeout = 1024; CommandTimeout = 1024; Pooling = False;SyncNotification = True; "


                    strConexao = "Server=localhost;Port=5433;Database=sped;User Id=postgres;Password=<password>;"

                    ChrData = "'"
                    ChrHora = "'"
                    FormData = DataDBase
                    ChrConcat = "||"
                Case Else
                    AbreConexao = False
                    Exit Function
            End Select

            Cnn = New SqlConnection(strConexao)

            strConexaoAtiva = strConexao

            ' Open only runs on a Closed connection, which a newly created one always is.
            If Cnn.State = ConnectionState.Closed Then
                Cnn.Open()
            End If

            Sistema = "Gestão"

        Catch ex As Exception
            ' Because of the End below, a reconnect that throws ends the application; the query
            ' helpers' "AbreConexao returned False" path is only reached for an unknown database
            ' type.
            Critica(ex.ToString)
            If Cnn IsNot Nothing Then Cnn.Close()
            End
        End Try
    End Function

    ''' <summary>
    ''' Builds "Select fields From tables [Where criterion] [Order By order]" into the module Sql;
    ''' for example "Cod, Nome", "Produto", "Cod = 1", "Nome" gives "Select Cod, Nome From Produto
    ''' Where Cod = 1 Order By Nome". Criterio is inserted verbatim, so the caller supplies any
    ''' quoting, for instance with ChrData. Returns True only when the first table has rows.
    ''' </summary>
    Public Function RetornaRegistro(ByRef Rs As DataSet, ByVal Tabelas As String, ByVal CamposRetorno As String, _
                                    Optional ByVal Criterio As String = "", _
                                    Optional ByVal Ordem As String = "", _
                                    Optional ByVal MaxRegistros As Integer = 0) As Boolean

' Retry target: jumping back re-runs the Dim statements, so the adapter, dataset and transaction
' start fresh on the rebuilt connection.
RetornaRegistro:
        Dim Da As New SqlDataAdapter
        Dim Ds As New DataSet
        Dim Comd As New SqlCommand
        Dim trn As SqlTransaction = Nothing

        Try
            Sql = "Select "
            Sql = Sql & CamposRetorno & " "
            Sql = Sql & "From "
            Sql = Sql & Tabelas & ""
            If Len(Criterio) > 0 Then
                Sql = Sql & " Where "
                Sql = Sql & Criterio
            End If
            If Len(Ordem) > 0 Then
                Sql = Sql & " Order By " & Ordem
            End If

            ' READ UNCOMMITTED makes the select read without waiting for locks held by other
            ' sessions, at the cost of seeing uncommitted rows.
            Sql = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED ;" & Sql & ";COMMIT;"

            Comd = New SqlCommand(Sql, Cn)
            ' The batch ends with COMMIT, so it runs in a transaction of its own.
            trn = Cn.BeginTransaction()
            Comd.Transaction = trn
            Da.SelectCommand = Comd
            Da.Fill(Ds)

            ' If no rows come back the result stays at its default, False.
            If Ds.Tables(0).Rows.Count > 0 Then
                RetornaRegistro = True
            End If

            ' Rs gets the dataset even when empty, so callers can still read column layout; on an
            ' exception Rs keeps whatever the caller passed in.
            Rs = Ds
            Exit Function
        Catch ex As Exception
            ' The failed query's transaction is ended here, or the next BeginTransaction on Cn fails.
            If trn IsNot Nothing AndAlso trn.Connection IsNot Nothing Then trn.Rollback()

            ' Only a closed or broken connection triggers reconnect and retry; other errors, such
            ' as bad SQL, show the message and return False.
            If Cn.State = ConnectionState.Closed Or Cn.State = ConnectionState.Broken Then
                If AbreConexao(Cn) Then
                    ex.Data.Clear()
                    GoTo RetornaRegistro
                Else
                    Critica(ex.Message)
                    Exit Function
                End If
            End If

            Critica(ex.Message)

            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Runs a full statement supplied by the caller inside a transaction that is rolled back after
    ''' Fill, so the data is read but nothing the statement changed is kept. The command timeout is
    ''' 1024 seconds. Returns True when the first table has rows. Reconnects and retries like the
    ''' other overload.
    ''' </summary>
    Public Function RetornaRegistro(ByRef Rs As DataSet, ByVal Sql As String, Optional ByVal Maxrecord As Integer = 0) As Boolean

RetornaRegistro:
        Dim Da As New SqlDataAdapter
        Dim Comd As SqlCommand = Nothing
        Dim Ds As New DataSet

        Dim trn As SqlTransaction = Nothing
        Try

            trn = Cn.BeginTransaction()

            Comd = New SqlCommand(Sql, Cn)
            Comd.Transaction = trn
            Comd.CommandTimeout = 1024
            Da.SelectCommand = Comd
            Da.Fill(Ds)
            ' Rolling back ends the transaction on Cn, so the next BeginTransaction on the shared
            ' connection can start.
            trn.Rollback()
            Comd.CommandTimeout = 0

            If Ds.Tables(0).Rows.Count > 0 Then
                RetornaRegistro = True
            End If

            Rs = Ds
            Exit Function
        Catch ex As Exception
            ' The failed query's transaction is ended here, or the next BeginTransaction on Cn fails.
            If trn IsNot Nothing AndAlso trn.Connection IsNot Nothing Then trn.Rollback()

            If Cn.State = ConnectionState.Closed Or Cn.State = ConnectionState.Broken Then
                If AbreConexao(Cn) Then
                    ex.Data.Clear()
                    GoTo RetornaRegistro
                Else
                    Critica(ex.Message)
                    Exit Function
                End If
            End If

            Critica(ex.Message)

            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Like the plain-text overload, but binds each Parametros entry as a typed SqlParameter.
    ''' NumeroInt goes through Convert.ToInt32, TextoStr is passed as VarChar unchanged, and Data is
    ''' parsed strictly as day/month/four-digit year with the invariant culture. A value that fails
    ''' conversion throws, is caught below, shows its message and returns False.
    ''' </summary>
    Public Function RetornaRegistro(ByRef Rs As DataSet, ByVal Sql As String, ByVal Parametro As List(Of Parametros)) As Boolean

RetornaRegistro:
        Dim Da As New SqlDataAdapter
        Dim Comd As SqlCommand = Nothing
        Dim Ds As New DataSet
        Dim Pt As CultureInfo = CultureInfo.InvariantCulture
        Dim trn As SqlTransaction = Nothing

        Try

            trn = Cn.BeginTransaction()

            Comd = New SqlCommand(Sql, Cn)
            Comd.Transaction = trn
            Comd.CommandTimeout = 1024


            ' Each entry's Campo must match a parameter name used in the Sql text, such as @Cod.
            For Each Linha In Parametro
                Dim oParameter As New SqlParameter

                If Linha.TipoCampos = TipoCampos.NumeroInt Then
                    oParameter = New SqlParameter(Linha.Campo, SqlDbType.Int)
                    oParameter.Value = Convert.ToInt32(Linha.ValorCampo)
                ElseIf Linha.TipoCampos = TipoCampos.TextoStr Then
                    oParameter = New SqlParameter(Linha.Campo, SqlDbType.VarChar)
                    oParameter.Value = Linha.ValorCampo
                ElseIf Linha.TipoCampos = TipoCampos.Data Then
                    oParameter = New SqlParameter(Linha.Campo, SqlDbType.DateTime)
                    oParameter.Value = DateTime.ParseExact(Linha.ValorCampo, "dd/MM/yyyy", Pt)
                End If
                Comd.Parameters.Add(oParameter)
            Next

            Da.SelectCommand = Comd
            Da.Fill(Ds)
            ' As in the other overload, the rollback discards any changes and frees Cn for the
            ' next transaction.
            trn.Rollback()
            Comd.CommandTimeout = 0

            If Ds.Tables(0).Rows.Count > 0 Then
                RetornaRegistro = True
            End If

            Rs = Ds
            Exit Function
        Catch ex As Exception
            ' The failed query's transaction is ended here, or the next BeginTransaction on Cn fails.
            If trn IsNot Nothing AndAlso trn.Connection IsNot Nothing Then trn.Rollback()

            If Cn.State = ConnectionState.Closed Or Cn.State = ConnectionState.Broken Then
                If AbreConexao(Cn) Then
                    ex.Data.Clear()
                    GoTo RetornaRegistro
                Else
                    Critica(ex.Message)
                    Exit Function
                End If
            End If

            Critica(ex.Message)

            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text, and "" when there is no row or the query
    ''' fails; for example ("Produto", "Nome", "Cod = 1") runs "Select Nome From Produto Where Cod =
    ''' 1". The query runs as a plain reader on Cn with no transaction, and the reconnect retry
    ''' works as in RetornaRegistro.
    ''' </summary>
    Public Function ValorcampoTabela(ByVal Tabela As String, ByVal Campo As String, ByVal Criterio As String) As String
ValorcampoTabela:
        Dim Da As New SqlDataAdapter
        Dim Drc As SqlDataReader
        Dim Comd As SqlCommand

        ' Preset to "" so that every error path that exits early returns an empty string.
        ValorcampoTabela = ""

        Try
            Sql = "Select "
            Sql = Sql & Campo & " "
            Sql = Sql & "From "
            Sql = Sql & Tabela & ""
            If Len(Criterio) > 0 Then
                Sql = Sql & " Where "
                Sql = Sql & Criterio
            End If
            Comd = New SqlCommand(Sql, Cn)
            Drc = Comd.ExecuteReader

            If Not Drc Is Nothing Then
                If Drc.Read Then
                    ValorcampoTabela = Drc(0).ToString
                Else
                    ValorcampoTabela = ""
                End If
            End If
            Comd.Dispose()
            Da.Dispose()
            ' The reader is closed before returning so the shared connection is not left with it
            ' open.
            Drc.Close()
            Exit Function
        Catch ex As Exception
            If Cn.State = ConnectionState.Closed Or Cn.State = ConnectionState.Broken Then
                If AbreConexao(Cn) Then
                    ex.Data.Clear()
                    GoTo ValorcampoTabela
                Else
                    Critica(ex.Message)
                    Exit Function
                End If
            End If

            Critica(ex.Message)
            Exit Function
        End Try


    End Function

    ''' <summary>
    ''' Returns a date literal wrapped in ChrData and shaped by FormData, or by Formato for this
    ''' call only. With ChrData ' and FormData dd/MM/yyyy the result is the date in that pattern
    ''' inside single quotes; with the Access settings, # replaces the quotes. With no Data, the
    ''' date comes from the server's current timestamp.
    ''' </summary>
    Public Function Retorna_Data(Optional ByVal Data As String = "", Optional ByVal Formato As String = "") As String
        Dim Dia As String
        Dim drc As New DataSet
        Dim aux As String = ""
        aux = ""
        Retorna_Data = ""
        Dia = ""
        ' The shared FormData is saved because Formato may overwrite it below; it is restored
        ' before returning, so the override never outlives this call.
        aux = FormData

        If Formato <> String.Empty Then
            FormData = Formato
        End If

        If Data = String.Empty Then

            ' FormData is sent to the server as a literal delimited by ChrData, and the text
            ' returned by the query is used as-is without being reparsed.
            Sql = "Select TO_CHAR(CURRENT_TIMESTAMP, " & ChrData & FormData & ChrData & ") AS DATA"
            If RetornaRegistro(drc, Sql) = True Then
                Data = drc.Tables(0).Rows(0).Item(0).ToString
            Else
                ' Used when the query returns no row or fails; assigning Today to a String formats
                ' it with the current culture, not with FormData.
                Data = Today
            End If
            Dia = ChrData & Data & ChrData

        Else
            ' A supplied Data is parsed with the current culture before being reformatted with
            ' FormData.
            Dia = ChrData & DateTime.Parse(Data).ToString(FormData) & ChrData
        End If

        FormData = aux
        Retorna_Data = Dia
    End Function

    ''' <summary>
    ''' Returns a date-time literal always shaped as MM/dd/yyyy HH:mm:ss inside ChrHora. Text of up
    ''' to eight characters is taken as a time of day on today's date, so "14:30" becomes today's
    ''' date at 14:30:00; longer text is parsed as a full date and time. With no argument the
    ''' server's timestamp is used, and the result is "" if that query returns no row.
    ''' </summary>
    Public Function Retorna_Hora(Optional ByVal Hora As String = "") As String
        Dim drc As New DataSet
        Retorna_Hora = ""

        If Hora = String.Empty Then
            Sql = "Select TO_CHAR(CURRENT_TIMESTAMP,'dd/MM/yyyy HH:mm:ss') as Data"
            If RetornaRegistro(drc, Sql) = True Then
                ' The server's text is reparsed with the current culture before being reformatted
                ' to month-first order.
                Retorna_Hora = ChrHora & DateTime.Parse(drc.Tables(0).Rows(0).Item(0).ToString).ToString("MM/dd/yyyy HH:mm:ss") & ChrHora
            End If
        Else
            If Len(Hora) <= 8 Then
                Retorna_Hora = ChrHora & DateTime.Parse(Today & " " & Hora).ToString("MM/dd/yyyy HH:mm:ss") & ChrHora
            Else
                Retorna_Hora = ChrHora & DateTime.Parse(Hora).ToString("MM/dd/yyyy HH:mm:ss") & ChrHora
            End If
        End If
    End Function

    Public CodRetorno As Object
End Module
End Namespace
