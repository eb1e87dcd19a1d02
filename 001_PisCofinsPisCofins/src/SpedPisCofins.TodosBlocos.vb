Imports PisCofins.PisCofins.Registros
Imports PisCofins.Escrituracao_PisCofins_Digital
Imports System
Imports System.Data.SqlClient
Imports System.Text
Imports BLLComum.Funcoes
Imports System.Linq

Partial Public Class SpedPisCofins
    ''' <summary>
    ''' Writes one call's worth of records to arquivo in a fixed block order: 0, A, C, D, F, M,
    ''' 1, then 9. Each record is built in linha, written, and cleared. ContadorRegistro0, A, C,
    ''' D, F, M, 1 and 9 count the lines of each block, and each x990 line prints its block's
    ''' counter. RsTemp collects the 9900 summary rows: Reg, REG_BLC (a register code) and
    ''' QTD_REG_BLC (its line count). The block 9 summary is written only when FinalArquivo is
    ''' nonzero. Collections enumerated without a Nothing check must be non-null: R0140, R0150,
    ''' R0200, R0400, R0500, A100, C010, C100, C500, D100, D500, F100, M100, M110, M200, M400, M500,
    ''' M510 and M800.
    ''' </summary>
    Public Sub GerarArquivoTexto_Todos_Blocos(ByVal _moEPCD As Escrituracao_PisCofins_Digital, ByVal StrFilial As String, ByVal FinalArquivo As Integer, ByVal QtdeFiliais_C As Integer, ByVal QtdeReg150 As Long, ByVal QtdeReg200 As Long, ByVal QtdeReg400 As Long, ByVal QtdeFiliais_A As Integer)
        Dim t_DT_FIM As String = ""
        ' A single builder holds one output line at a time for every block written in this call.
        ' Remove(0, Length) clears the text but keeps the buffer already allocated, so its
        ' capacity grows to fit the longest record and is then reused, instead of a new builder
        ' being made for each line.
        Dim linha As New StringBuilder

        ' Receives the result of each RsTemp.Select by register code. DataTable.Select returns an
        ' array rather than Nothing. An empty array means the code has no 9900 row yet; otherwise
        ' element 0 is the row whose QTD_REG_BLC is read or raised. DataTable string comparisons
        ' are case-insensitive by default, so "a010" and "A010" find the same row.
        Dim VrRows As DataRow()
        t_DT_FIM = FRM_PISCOFINS.MSK_DT_FIM.Text
        ' This first NewRow is used only for the 0000 row. Every later row gets its own
        ' NewRow, because a DataRow that already belongs to a table cannot be added again.
        Dim LinDados As DataRow = RsTemp.NewRow
        'BLOCO 0
        If _moEPCD.R0000 IsNot Nothing Then
            ' Every line starts with "|" and puts "|" after each field. Values are written as
            ' they are, so a "|" inside a value would be read as a field break.
            linha.Append("|" & _moEPCD.R0000.REG.Trim & "|")
            ' After REG, the 0000 line carries 13 fields in this fixed order, from COD_VER to
            ' IND_ATIV, so it holds 14 values and 15 pipes. Reordering these Append calls moves
            ' the columns in the output line.
            linha.Append(_moEPCD.R0000.COD_VER.Trim & "|")
            linha.Append(_moEPCD.R0000.TIPO_ESCRIT.Trim & "|")
            linha.Append(_moEPCD.R0000.IND_SIT_ESP.Trim & "|")
            linha.Append(_moEPCD.R0000.NUM_REC_ANTERIOR.Trim & "|")
            ' DT_INI and DT_FIN are copied as the strings R0000 holds, with only Trim applied. No
            ' date formatting happens here, so they appear in the file in whatever format was
            ' stored in R0000.
            linha.Append(_moEPCD.R0000.DT_INI.Trim & "|")
            linha.Append(_moEPCD.R0000.DT_FIN.Trim & "|")
            ' Each field is trimmed with String.Trim, so a string property that is Nothing
            ' throws NullReferenceException here and stops the whole file.
            linha.Append(_moEPCD.R0000.NOME.Trim & "|")
            linha.Append(_moEPCD.R0000.CNPJ.Trim & "|")
            linha.Append(_moEPCD.R0000.UF.Trim & "|")
            linha.Append(_moEPCD.R0000.COD_MUN.Trim & "|")
            linha.Append(_moEPCD.R0000.SUFRAMA.Trim & "|")
            linha.Append(_moEPCD.R0000.IND_NAT_PJ.Trim & "|")
            ' Environment.NewLine ends each line with the line break of the platform that runs the
            ' export, which is CR LF on Windows. Every record in this method ends its last field
            ' the same way.
            linha.Append(_moEPCD.R0000.IND_ATIV.Trim & "|" & Environment.NewLine)

            ' Every record follows the same order: Flush, Write, then Remove. Remove empties
            ' linha so the next record does not carry this one's text. No Flush follows the
            ' final Write in this method, so the caller must flush or close arquivo.
            arquivo.Flush()
            ' Write receives the builder and outputs its current text. Because the Flush just
            ' before it has already run, the previous record has left the writer's buffer before
            ' this one enters it.
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The 0000 to 0111 rows are added with no lookup, unlike the records further down.
            ' Each call therefore adds one row per record that is present.
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = "0000"
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)
            ' Counts this line toward block 0. The counter is a class member and is not reset
            ' in this method, so it continues from its current value.
            ContadorRegistro0 += 1
        End If

        If _moEPCD.R0001 IsNot Nothing Then
            ' For REG "0001" and IND_MOV "0", this writes |0001|0| followed by a line break.
            linha.Append("|" & _moEPCD.R0001.REG.Trim & "|")
            ' IND_MOV is the only field of 0001, so its Append also carries the line break. A001,
            ' C001, D001, F001, M001, 1001 and 9001 below share this two-value shape, REG followed
            ' by IND_MOV.
            linha.Append(_moEPCD.R0001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' NewRow returns a detached row that has RsTemp's columns. It becomes part of the
            ' table, and visible to later Select lookups, only when Rows.Add runs a few lines
            ' below.
            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            ' The 0000 row stores the literal "0000", but this row stores the trimmed REG of
            ' R0001, so its REG_BLC follows whatever code the record object carries.
            LinDados.Item("REG_BLC") = _moEPCD.R0001.REG.Trim
            ' QTD_REG_BLC is declared as Single in RsTemp, so the Integer 1 is stored as a Single.
            ' A whole-number Single prints without decimals when the 9900 loop at the end joins it
            ' into a line, so it appears as 1.
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)
            ContadorRegistro0 += 1
        End If

        If _moEPCD.R0100 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R0100.REG.Trim & "|")
            ' 0100 writes 13 fields after REG, ending with COD_MUN. An empty value becomes nothing
            ' between two pipes, so a blank FAX shows as "||" at its position in the line.
            linha.Append(_moEPCD.R0100.NOME.Trim & "|")
            linha.Append(_moEPCD.R0100.CPF.Trim & "|")
            linha.Append(_moEPCD.R0100.CRC.Trim & "|")
            linha.Append(_moEPCD.R0100.CNPJ.Trim & "|")
            linha.Append(_moEPCD.R0100.CEP.Trim & "|")
            linha.Append(_moEPCD.R0100.ENDERECO.Trim & "|")
            linha.Append(_moEPCD.R0100.NUM.Trim & "|")
            linha.Append(_moEPCD.R0100.COMPL.Trim & "|")
            linha.Append(_moEPCD.R0100.BAIRRO.Trim & "|")
            linha.Append(_moEPCD.R0100.FONE.Trim & "|")
            linha.Append(_moEPCD.R0100.FAX.Trim & "|")
            linha.Append(_moEPCD.R0100.EMAIL.Trim & "|")
            linha.Append(_moEPCD.R0100.COD_MUN.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = _moEPCD.R0100.REG.Trim
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)
            ContadorRegistro0 += 1
        End If

        If _moEPCD.R0110 IsNot Nothing Then
            ' The comparison is exact and untrimmed. "003" adds IND_REG_CUM as a fifth field
            ' after REG. Any other value, including " 003" or Nothing, writes only four
            ' fields.
            If _moEPCD.R0110.COD_VERSAO = "003" Then
                ' COD_VERSAO is only tested and never appended. It selects the layout of the 0110
                ' line without becoming part of that line.
                linha.Append("|" & _moEPCD.R0110.REG.Trim & "|")
                linha.Append(_moEPCD.R0110.COD_INC_TRIB.Trim & "|")
                linha.Append(_moEPCD.R0110.IND_APRO_CRED.Trim & "|")
                linha.Append(_moEPCD.R0110.COD_TIPO_CONT.Trim & "|")
                linha.Append(_moEPCD.R0110.IND_REG_CUM.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
            Else
                ' This branch repeats the first four Appends of the "003" branch word for word.
                ' Any change to REG, COD_INC_TRIB, IND_APRO_CRED or COD_TIPO_CONT has to be made
                ' in both branches, or the two layouts will differ in more than IND_REG_CUM.
                linha.Append("|" & _moEPCD.R0110.REG.Trim & "|")
                linha.Append(_moEPCD.R0110.COD_INC_TRIB.Trim & "|")
                linha.Append(_moEPCD.R0110.IND_APRO_CRED.Trim & "|")
                linha.Append(_moEPCD.R0110.COD_TIPO_CONT.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
            End If

            ' The 0110 row is added after the If, so one row is created whichever of the two
            ' layouts was written.
            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = _moEPCD.R0110.REG.Trim
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)
            ContadorRegistro0 += 1
        End If

        If _moEPCD.R0111 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R0111.REG.Trim & "|")
            linha.Append(_moEPCD.R0111.REC_BRU_NCUM_TRIB_MI.Trim & "|")
            linha.Append(_moEPCD.R0111.REC_BRU_NCUM_NT_MI.Trim & "|")
            linha.Append(_moEPCD.R0111.REC_BRU_NCUM_EXP.Trim & "|")
            linha.Append(_moEPCD.R0111.REC_BRU_CUM.Trim & "|")
            ' 0111 writes five amounts after REG. REC_BRU_TOTAL is copied as given, and this
            ' method does not compare it with the four amounts before it.
            linha.Append(_moEPCD.R0111.REC_BRU_TOTAL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = _moEPCD.R0111.REG.Trim
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)
            ContadorRegistro0 += 1
        End If

        ' R0140 is enumerated without a Nothing check. An empty R0140 writes no 0140 lines and
        ' leaves 0140 out of the 9900 summary, whatever QtdeFiliais_C holds, because the 0140 row
        ' is only ever made inside this loop.
        For Each Reg0140 As Reg0140 In _moEPCD.R0140
            linha.Append("|" & Reg0140.REG.Trim & "|")
            linha.Append(Reg0140.COD_EST.Trim & "|")
            linha.Append(Reg0140.NOME.Trim & "|")
            linha.Append(Reg0140.CNPJ.Trim & "|")
            linha.Append(Reg0140.UF.Trim & "|")
            linha.Append(Reg0140.IE.Trim & "|")
            linha.Append(Reg0140.COD_MUN.Trim & "|")
            linha.Append(Reg0140.IM.Trim & "|")
            ' Each 0140 line carries eight fields after REG, from COD_EST to SUFRAMA. The line
            ' break sits after SUFRAMA.
            linha.Append(Reg0140.SUFRAMA.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The row is looked up by register code. When a row already exists, this record's
            ' count stays as first set.
            VrRows = RsTemp.Select("REG_BLC ='" & Reg0140.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = Reg0140.REG.Trim
                ' The 0140 count comes from QtdeFiliais_C, not from the number of R0140 items.
                ' It is set once, on the first 0140 line.
                LinDados.Item("QTD_REG_BLC") = QtdeFiliais_C
                RsTemp.Rows.Add(LinDados)
            End If
            ' The block 0 counter rises once for each 0140 line actually written. It depends on
            ' how many items R0140 has, not on QtdeFiliais_C.
            ContadorRegistro0 += 1
        Next
        ' Like R0140, R0150 must be non-null. Each item gives one 0150 line with twelve fields
        ' after REG, from COD_PART to BAIRRO.
        For Each Reg0150 As Reg0150 In _moEPCD.R0150
            linha.Append("|" & Reg0150.REG.Trim & "|")
            linha.Append(Reg0150.COD_PART.Trim & "|")
            linha.Append(Reg0150.NOME.Trim & "|")
            linha.Append(Reg0150.COD_PAIS.Trim & "|")
            linha.Append(Reg0150.CNPJ.Trim & "|")
            linha.Append(Reg0150.CPF.Trim & "|")
            linha.Append(Reg0150.IE.Trim & "|")
            linha.Append(Reg0150.COD_MUN.Trim & "|")
            linha.Append(Reg0150.SUFRAMA.Trim & "|")
            linha.Append(Reg0150.ENDERECO.Trim & "|")
            linha.Append(Reg0150.NUM.Trim & "|")
            linha.Append(Reg0150.COMPL.Trim & "|")
            linha.Append(Reg0150.BAIRRO.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' When QtdeReg150 is 0, the 0150 lines are still written and counted in block 0,
            ' but no 9900 row is made for them.
            If QtdeReg150 > 0 Then
                ' The lookup runs only when QtdeReg150 is positive. With three 0150 items and
                ' QtdeReg150 = 5, the first item adds a row of 5 and the next two find it, so the
                ' row holds 5 while block 0 gains 3.
                VrRows = RsTemp.Select("REG_BLC ='" & Reg0150.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = Reg0150.REG.Trim
                    ' The row takes the caller's QtdeReg150 as its count, and later 0150 lines
                    ' do not change it.
                    LinDados.Item("QTD_REG_BLC") = QtdeReg150
                    RsTemp.Rows.Add(LinDados)
                End If
            End If
            ' This increment sits outside the QtdeReg150 test, so block 0 and the 0990 total
            ' include each 0150 line that was written.
            ContadorRegistro0 += 1
        Next
        If _moEPCD.R0190 IsNot Nothing Then
            ' 0190 writes UNID and DESCR after REG. R0190 is a single member, so one call writes
            ' at most one 0190 line.
            linha.Append("|" & _moEPCD.R0190.REG.Trim & "|")
            linha.Append(_moEPCD.R0190.UNID.Trim & "|")
            linha.Append(_moEPCD.R0190.DESCR.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The lookup uses REG.Trim, but the row stores the literal "0190", so the two
            ' match only while REG is exactly "0190".
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R0190.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = "0190"
                ' Like 0140, the 0190 count is QtdeFiliais_C.
                LinDados.Item("QTD_REG_BLC") = QtdeFiliais_C
                RsTemp.Rows.Add(LinDados)

                ContadorRegistro0 += 1
            End If
        End If
        ' R0200 must be non-null. Each item writes eleven fields after REG, from COD_ITEM to
        ' ALIQ_ICMS, with ALIQ_ICMS carrying the line break.
        For Each Reg0200 As Reg0200 In _moEPCD.R0200
            linha.Append("|" & Reg0200.REG.Trim & "|")
            linha.Append(Reg0200.COD_ITEM.Trim & "|")
            linha.Append(Reg0200.DESCR_ITEM.Trim & "|")
            linha.Append(Reg0200.COD_BARRA.Trim & "|")
            linha.Append(Reg0200.COD_ANT_ITEM.Trim & "|")
            linha.Append(Reg0200.UNID_INV.Trim & "|")
            linha.Append(Reg0200.TIPO_ITEM.Trim & "|")
            linha.Append(Reg0200.COD_NCM.Trim & "|")
            linha.Append(Reg0200.EX_IPI.Trim & "|")
            linha.Append(Reg0200.COD_GEN.Trim & "|")
            linha.Append(Reg0200.COD_LST.Trim & "|")
            linha.Append(Reg0200.ALIQ_ICMS.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' QtdeReg200 only decides whether a row is made. The count written is R0200.Count:
            ' with 3 items, the first iteration adds a row of 3 and the next two find it and
            ' leave it unchanged.
            If QtdeReg200 > 0 Then
                VrRows = RsTemp.Select("REG_BLC ='" & Reg0200.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = Reg0200.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = _moEPCD.R0200.Count
                    RsTemp.Rows.Add(LinDados)
                End If
            End If
            ' Block 0 gains one for each 0200 line whether or not QtdeReg200 is positive, so 0990
            ' counts every 0200 written.
            ContadorRegistro0 += 1
        Next
        If _moEPCD.R0205 IsNot Nothing Then
            ' 0205, 0206 and 0208 are single members of _moEPCD. When present, each gives one line
            ' per call, in this order, after all 0200 lines.
            linha.Append("|" & _moEPCD.R0205.REG.Trim & "|")
            linha.Append(_moEPCD.R0205.DESCR_ANT_ITEM.Trim & "|")
            linha.Append(_moEPCD.R0205.DT_INI.Trim & "|")
            linha.Append(_moEPCD.R0205.DT_FIM.Trim & "|")
            linha.Append(_moEPCD.R0205.COD_ANT_ITEM.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro0 += 1
            ' SomaRegistro9900 trims REG itself, so the untrimmed property is passed. It adds a
            ' 0205 row of 1 or raises the existing one. The 0140, 0150, 0200 and 0400 rows instead
            ' keep their first value, so this count is the one that grows on each call made
            ' without Clear.
            SomaRegistro9900(_moEPCD.R0205.REG)
        End If
        If _moEPCD.R0206 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R0206.REG.Trim & "|")
            linha.Append(_moEPCD.R0206.COD_COMB.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro0 += 1
            ' For example, the first call with R0206 present creates the 0206 row at 1. A second
            ' call before Clear raises it to 2 and adds one more line to ContadorRegistro0.
            SomaRegistro9900(_moEPCD.R0206.REG)
        End If

        If _moEPCD.R0208 IsNot Nothing Then
            ' 0208 writes COD_TAB, COD_GRU and MARCA_COM after REG, and it is summed through
            ' SomaRegistro9900 like 0205 and 0206.
            linha.Append("|" & _moEPCD.R0208.REG.Trim & "|")
            linha.Append(_moEPCD.R0208.COD_TAB.Trim & "|")
            linha.Append(_moEPCD.R0208.COD_GRU.Trim & "|")
            linha.Append(_moEPCD.R0208.MARCA_COM.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro0 += 1
            SomaRegistro9900(_moEPCD.R0208.REG)
        End If

        ' R0400 must be non-null. Each item writes COD_NAT and DESCR_NAT after REG.
        For Each Reg0400 As Reg0400 In _moEPCD.R0400
            linha.Append("|" & Reg0400.REG.Trim & "|")
            linha.Append(Reg0400.COD_NAT.Trim & "|")
            linha.Append(Reg0400.DESCR_NAT.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' Same rule as 0200: QtdeReg400 gates the row, and R0400.Count supplies its value.
            If QtdeReg400 > 0 Then
                VrRows = RsTemp.Select("REG_BLC ='" & Reg0400.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = Reg0400.REG.Trim
                    ' QtdeReg400 only has to be positive. With R0400 holding 4 items and
                    ' QtdeReg400 = 1, the row reads 4.
                    LinDados.Item("QTD_REG_BLC") = _moEPCD.R0400.Count
                    RsTemp.Rows.Add(LinDados)
                End If
            End If
            ContadorRegistro0 += 1
        Next
        If _moEPCD.R0450 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R0450.REG.Trim & "|")
            linha.Append(_moEPCD.R0450.COD_INF.Trim & "|")
            ' TXT is trimmed like the other fields, so leading and trailing spaces of the free
            ' text never reach the file.
            linha.Append(_moEPCD.R0450.TXT.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro0 += 1
            SomaRegistro9900(_moEPCD.R0450.REG)
        End If
        ' R0500 must be non-null. Each account writes eight fields after REG, and because its row
        ' is kept by SomaRegistro9900, five accounts leave the 0500 row at 5.
        For Each Reg0500 As Reg0500 In _moEPCD.R0500
            linha.Append("|" & Reg0500.REG.Trim & "|")
            linha.Append(Reg0500.DT_ALT.Trim & "|")
            linha.Append(Reg0500.COD_NAT_CC.Trim & "|")
            linha.Append(Reg0500.IND_CTA.Trim & "|")
            linha.Append(Reg0500.NIVEL.Trim & "|")
            linha.Append(Reg0500.COD_CTA.Trim & "|")
            linha.Append(Reg0500.NOME_CTA.Trim & "|")
            linha.Append(Reg0500.COD_CTA_REF.Trim & "|")
            linha.Append(Reg0500.CNPJ_EST.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            SomaRegistro9900(Reg0500.REG)
            ContadorRegistro0 += 1
        Next
        ' 0600 writes DT_ALT, COD_CCUS and CCUS after REG. When present, it is the last detail
        ' line of block 0 before 0990.
        If _moEPCD.R0600 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R0600.REG.Trim & "|")
            linha.Append(_moEPCD.R0600.DT_ALT.Trim & "|")
            linha.Append(_moEPCD.R0600.COD_CCUS.Trim & "|")
            linha.Append(_moEPCD.R0600.CCUS.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro0 += 1
            SomaRegistro9900(_moEPCD.R0600.REG)
        End If
        If _moEPCD.R0990 IsNot Nothing Then
            ' The counter is incremented before it is written so the 0990 record counts itself.
            ContadorRegistro0 += 1
            linha.Append("|" & _moEPCD.R0990.REG.Trim & "|")
            ' ToString with no format prints the Integer as plain digits without group separators,
            ' so a block of 1234 lines prints as 1234.
            linha.Append(ContadorRegistro0.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' When a 0990 row already exists, for example from an earlier call without Clear, its
            ' count is left as it is. A990, C990, D990 and 1990 add one in that same situation.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R0990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.R0990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(LinDados)
            End If
        End If
        'BLOCO A
        If _moEPCD.A001 IsNot Nothing Then

            ' Block A starts here. ContadorRegistroA is separate from the block 0 counter, so A990
            ' reports only lines of block A.
            linha.Append("|" & _moEPCD.A001.REG.Trim & "|")
            linha.Append(_moEPCD.A001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' The A001 row is created once and never raised, so A001 stays at 1 in the summary
            ' however many calls write it before Clear.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.A001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.A001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            End If

            ContadorRegistroA += 1
        End If
        If _moEPCD.A010 IsNot Nothing Then
            linha.Append("|" & _moEPCD.A010.REG.Trim & "|")
            ' A010 writes only CNPJ after REG. For a CNPJ of "12", the line is |A010|12|.
            linha.Append(_moEPCD.A010.CNPJ.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The lookup uses REG.Trim, while a new row stores the literal "A010". A REG other
            ' than exactly "A010" would never find that row.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.A010.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = "A010"
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                ' Select returns the table's own rows, so this increment updates RsTemp
                ' directly. The += is late-bound on the column's stored value.
                VrRows(0)("QTD_REG_BLC") += 1
            End If

            ' The A010 line counts toward block A whether its 9900 row was just created or raised.
            ContadorRegistroA += 1
        End If
        ' Each A100 is followed by the A110, A111 and A120 lines, and then by its own A170
        ' children.
        For Each RegA100 As RegA100 In _moEPCD.A100

            ' A100 writes twenty fields after REG, from IND_OPER to VL_ISS, each trimmed. VL_ISS
            ' is the last field and carries the line break.
            linha.Append("|" & RegA100.REG.Trim & "|")
            linha.Append(RegA100.IND_OPER.Trim & "|")
            linha.Append(RegA100.IND_EMIT.Trim & "|")
            linha.Append(RegA100.COD_PART.Trim & "|")
            linha.Append(RegA100.COD_SIT.Trim & "|")
            linha.Append(RegA100.SER.Trim & "|")
            linha.Append(RegA100.SUBSER.Trim & "|")
            linha.Append(RegA100.NUM_DOC.Trim & "|")
            linha.Append(RegA100.CHV_NFSE.Trim & "|")
            linha.Append(RegA100.DT_DOC.Trim & "|")
            linha.Append(RegA100.DT_EXE_SERV.Trim & "|")
            linha.Append(RegA100.VL_DOC.Trim & "|")
            linha.Append(RegA100.IND_PGTO.Trim & "|")
            linha.Append(RegA100.VL_DESC.Trim & "|")
            linha.Append(RegA100.VL_BC_PIS.Trim & "|")
            linha.Append(RegA100.VL_PIS.Trim & "|")
            linha.Append(RegA100.VL_BC_COFINS.Trim & "|")
            linha.Append(RegA100.VL_COFINS.Trim & "|")
            linha.Append(RegA100.VL_PIS_RET.Trim & "|")
            linha.Append(RegA100.VL_COFINS_RET.Trim & "|")
            linha.Append(RegA100.VL_ISS.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' The counter is raised before the 9900 lookup. Both steps happen once per A100
            ' line, so their order does not affect the totals.
            ContadorRegistroA += 1
            ' A100 rows follow the add-or-raise pattern, so three A100 items leave the A100 row at
            ' 3, matching the three lines written.
            VrRows = RsTemp.Select("REG_BLC ='" & RegA100.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = RegA100.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
            ' A110, A111 and A120 are single members of _moEPCD, so the same line is repeated
            ' under every A100 and counted each time.
            If _moEPCD.A110 IsNot Nothing Then

                linha.Append("|" & _moEPCD.A110.REG.Trim & "|")
                linha.Append(_moEPCD.A110.COD_INF.Trim & "|")
                linha.Append(_moEPCD.A110.TXT_COMPL.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroA += 1
                ' Because A110 is repeated under each A100, its row follows the number of A100
                ' lines. With three A100 items and A110 present, the A110 row reads 3 and block A
                ' gains 3 lines for it.
                SomaRegistro9900(_moEPCD.A110.REG)
            End If
            If _moEPCD.A111 IsNot Nothing Then
                linha.Append("|" & _moEPCD.A111.REG.Trim & "|")
                linha.Append(_moEPCD.A111.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.A111.IND_PROC.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroA += 1
                ' A111 behaves the same way as A110: its row and block A each rise by one for
                ' every A100 written.
                SomaRegistro9900(_moEPCD.A111.REG)
            End If
            If _moEPCD.A120 IsNot Nothing Then
                linha.Append("|" & _moEPCD.A120.REG.Trim & "|")
                linha.Append(_moEPCD.A120.VL_TOT_SERV.Trim & "|")
                linha.Append(_moEPCD.A120.VL_BC_PIS.Trim & "|")
                linha.Append(_moEPCD.A120.VL_PIS_IMP.Trim & "|")
                linha.Append(_moEPCD.A120.DT_PAG_PIS.Trim & "|")
                linha.Append(_moEPCD.A120.VL_BC_COFINS.Trim & "|")
                linha.Append(_moEPCD.A120.VL_COFINS_IMP.Trim & "|")
                linha.Append(_moEPCD.A120.DT_PAG_COFINS.Trim & "|")
                ' A120 writes eight fields after REG, ending with LOC_EXE_SERV. It appears after
                ' A111 and before the A170 lines of the same A100.
                linha.Append(_moEPCD.A120.LOC_EXE_SERV.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroA += 1
                SomaRegistro9900(_moEPCD.A120.REG)
            End If
            ' A170 lines come from this A100's own collection, not from a shared one.
            For Each RegA170 As RegA170 In RegA100.A170
                ' A170 writes seventeen fields after REG, from NUM_ITEM to COD_CCUS, all trimmed.
                linha.Append("|" & RegA170.REG.Trim & "|")
                linha.Append(RegA170.NUM_ITEM.Trim & "|")
                linha.Append(RegA170.COD_ITEM.Trim & "|")
                linha.Append(RegA170.DESCR_COMPL.Trim & "|")
                linha.Append(RegA170.VL_ITEM.Trim & "|")
                linha.Append(RegA170.VL_DESC.Trim & "|")
                linha.Append(RegA170.NAT_BC_CRED.Trim & "|")
                linha.Append(RegA170.IND_ORIG_CRED.Trim & "|")
                linha.Append(RegA170.CST_PIS.Trim & "|")
                linha.Append(RegA170.VL_BC_PIS.Trim & "|")
                linha.Append(RegA170.ALIQ_PIS.Trim & "|")
                linha.Append(RegA170.VL_PIS.Trim & "|")
                linha.Append(RegA170.CST_COFINS.Trim & "|")
                linha.Append(RegA170.VL_BC_COFINS.Trim & "|")
                linha.Append(RegA170.ALIQ_COFINS.Trim & "|")
                linha.Append(RegA170.VL_COFINS.Trim & "|")
                linha.Append(RegA170.COD_CTA.Trim & "|")
                linha.Append(RegA170.COD_CCUS.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ' The A170 row gathers lines from all A100 items. Two A100 with two and three A170
                ' children give an A170 row of 5.
                VrRows = RsTemp.Select("REG_BLC ='" & RegA170.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegA170.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1

                    RsTemp.Rows.Add(LinDados)
                Else
                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroA += 1
            Next
        Next

        If _moEPCD.A990 IsNot Nothing Then
            ' Adds one for the A990 line itself before printing. For example, A001, A010, one
            ' A100 and two A170 make 5 lines, so the output is |A990|6|.
            ContadorRegistroA += 1
            linha.Append("|" & _moEPCD.A990.REG.Trim & "|")
            linha.Append(ContadorRegistroA.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' A990 is found here only if an earlier call on the same RsTemp added it, and then its
            ' count rises by one.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.A990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.A990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
        End If

        'Bloco C
        If _moEPCD.C001 IsNot Nothing Then

            ' Block C starts here. ContadorRegistroC counts its lines, and C990 prints that total.
            linha.Append("|" & _moEPCD.C001.REG.Trim & "|")
            ' IND_MOV is not trimmed. The & operator turns Nothing into an empty field instead
            ' of throwing, but any surrounding spaces are kept.
            linha.Append(_moEPCD.C001.IND_MOV & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' As with A001, the C001 row is created once and not raised by later calls.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.C001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.C001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            End If

            ContadorRegistroC += 1
        End If
        For Each Reg010 As RegC010 In _moEPCD.C010
            ' A new cRefC100 is created for each C010 and seeded with that C010's COD_FILIAL,
            ' so state from the previous C010 does not carry into its filters.
            Dim _Reg100 As New cRefC100 With {.COD_FILIAL_INICIAL = Reg010.COD_FILIAL}

            ' The C010 line holds CNPJ and IND_ESCRI after REG. Its ContadorRegistroC increment
            ' comes only at the end of the iteration, after the C100 tree and, on the first C010,
            ' the shared records.
            linha.Append("|" & Reg010.REG.Trim & "|")
            linha.Append(Reg010.CNPJ.Trim & "|")
            ' IND_ESCRI is joined with & and no Trim. A Nothing value therefore writes an empty
            ' field, and any surrounding spaces stay.
            linha.Append(Reg010.IND_ESCRI & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The C010 row is only created, never raised. With three C010 items, the first makes
            ' it with QtdeFiliais_C, and the next two find it and leave it unchanged.
            VrRows = RsTemp.Select("REG_BLC ='" & Reg010.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = "C010"
                ' The C010 count is QtdeFiliais_C, set once. Later C010 lines leave it as it
                ' is.
                LinDados.Item("QTD_REG_BLC") = QtdeFiliais_C

                RsTemp.Rows.Add(LinDados)
            End If
            ' Where is lazy. ExeFiltro runs while this loop advances, so changes made to
            ' _Reg100 inside the loop, such as CodNfTemp and COD_FILIAL_FINAL, are visible to
            ' it for the C100 items still to come.
            For Each RegC100 As RegC100 In _moEPCD.C100.Where(AddressOf _Reg100.ExeFiltro)
                ' C100 writes 28 fields after REG, from IND_OPER to VL_COFINS_ST.
                linha.Append("|" & RegC100.REG.Trim & "|")
                linha.Append(RegC100.IND_OPER.Trim & "|")
                linha.Append(RegC100.IND_EMIT.Trim & "|")
                linha.Append(RegC100.COD_PART.Trim & "|")
                linha.Append(RegC100.COD_MOD.Trim & "|")
                linha.Append(RegC100.COD_SIT.Trim & "|")
                linha.Append(RegC100.SER.Trim & "|")
                linha.Append(RegC100.NUM_DOC.Trim & "|")
                linha.Append(RegC100.CHV_NFE.Trim & "|")
                linha.Append(RegC100.DT_DOC.Trim & "|")
                linha.Append(RegC100.DT_E_S.Trim & "|")
                linha.Append(RegC100.VL_DOC.Trim & "|")
                linha.Append(RegC100.IND_PGTO.Trim & "|")
                linha.Append(RegC100.VL_DESC.Trim & "|")
                linha.Append(RegC100.VL_ABAT_NT.Trim & "|")
                linha.Append(RegC100.VL_MERC.Trim & "|")
                linha.Append(RegC100.IND_FRT.Trim & "|")
                linha.Append(RegC100.VL_FRT.Trim & "|")
                linha.Append(RegC100.VL_SEG.Trim & "|")
                linha.Append(RegC100.VL_OUT_DA.Trim & "|")
                linha.Append(RegC100.VL_BC_ICMS.Trim & "|")
                linha.Append(RegC100.VL_ICMS.Trim & "|")
                linha.Append(RegC100.VL_BC_ICMS_ST.Trim & "|")
                linha.Append(RegC100.VL_ICMS_ST.Trim & "|")
                linha.Append(RegC100.VL_IPI.Trim & "|")
                linha.Append(RegC100.VL_PIS.Trim & "|")
                linha.Append(RegC100.VL_COFINS.Trim & "|")
                linha.Append(RegC100.VL_PIS_ST.Trim & "|")
                ' The last field is not trimmed, so a Nothing value becomes an empty field
                ' instead of throwing.
                linha.Append(RegC100.VL_COFINS_ST & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ' Block C gains one only for the C100 items that ExeFiltro accepted and that were
                ' written here.
                ContadorRegistroC += 1

                VrRows = RsTemp.Select("REG_BLC ='" & RegC100.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegC100.REG.Trim
                    ' The count is the whole C100 collection, not the filtered set for this
                    ' C010. It is set once, and later C100 lines do not add to it.
                    LinDados.Item("QTD_REG_BLC") = _moEPCD.C100.Count

                    RsTemp.Rows.Add(LinDados)
                End If

                ' CodNfTemp must be assigned before the C170 Where below is enumerated. Its
                ' filter runs lazily inside that For Each and sees whatever value _Reg100
                ' holds at that moment.
                _Reg100.CodNfTemp = RegC100.CodNf

                ' C110, C111 and C120 are single members of _moEPCD, so each C100 repeats the
                ' same lines.
                If _moEPCD.C110 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.C110.REG.Trim & "|")
                    linha.Append(_moEPCD.C110.COD_INF.Trim & "|")
                    ' C110 writes COD_INF and TXT_COMPL. TXT_COMPL is joined untrimmed, so Nothing
                    ' gives an empty last field.
                    linha.Append(_moEPCD.C110.TXT_COMPL & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ' The C110 row uses add-or-raise, so while C110 is present it ends equal to
                    ' the number of C100 lines written across all C010 items.
                    VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.C110.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = _moEPCD.C110.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1

                        RsTemp.Rows.Add(LinDados)
                    Else
                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroC += 1
                End If
                If _moEPCD.C111 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.C111.REG.Trim & "|")
                    linha.Append(_moEPCD.C111.NUM_PROC.Trim & "|")
                    ' C111's last field, IND_PROC, is joined without Trim, while NUM_PROC is
                    ' trimmed.
                    linha.Append(_moEPCD.C111.IND_PROC & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ' The same add-or-raise rule as for C110 applies: C111 gains one for each C100
                    ' written.
                    VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.C111.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = _moEPCD.C111.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1

                        RsTemp.Rows.Add(LinDados)
                    Else
                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroC += 1
                End If
                If _moEPCD.C120 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.C120.REG.Trim & "|")
                    linha.Append(_moEPCD.C120.COD_DOC_IMP.Trim & "|")
                    linha.Append(_moEPCD.C120.NUM_DOC_IMP.Trim & "|")
                    linha.Append(_moEPCD.C120.VL_PIS_IMP.Trim & "|")
                    ' C120 writes four fields after REG. VL_COFINS_IMP, the last one, is joined
                    ' untrimmed.
                    linha.Append(_moEPCD.C120.VL_COFINS_IMP & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ' C120's row ends equal to the number of C100 lines written while C120 is
                    ' present.
                    VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.C120.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = _moEPCD.C120.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1

                        RsTemp.Rows.Add(LinDados)
                    Else
                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroC += 1
                End If

                ' Only C170 items that _Reg100.ExeFiltro170 accepts are written.
                For Each RegC170 As RegC170 In RegC100.C170.Where(AddressOf _Reg100.ExeFiltro170)
                    ' C170 writes 36 fields after REG, from NUM_ITEM to COD_CTA. Only COD_CTA, the
                    ' last, skips Trim.
                    linha.Append("|" & RegC170.REG.Trim & "|")
                    linha.Append(RegC170.NUM_ITEM.Trim & "|")
                    linha.Append(RegC170.COD_ITEM.Trim & "|")
                    linha.Append(RegC170.DESCR_COMPL.Trim & "|")
                    linha.Append(RegC170.QTD.Trim & "|")
                    linha.Append(RegC170.UNID.Trim & "|")
                    linha.Append(RegC170.VL_ITEM.Trim & "|")
                    linha.Append(RegC170.VL_DESC.Trim & "|")
                    linha.Append(RegC170.IND_MOV.Trim & "|")
                    linha.Append(RegC170.CST_ICMS.Trim & "|")
                    linha.Append(RegC170.CFOP.Trim & "|")
                    linha.Append(RegC170.COD_NAT.Trim & "|")
                    linha.Append(RegC170.VL_BC_ICMS.Trim & "|")
                    linha.Append(RegC170.ALIQ_ICMS.Trim & "|")
                    linha.Append(RegC170.VL_ICMS.Trim & "|")
                    linha.Append(RegC170.VL_BC_ICMS_ST.Trim & "|")
                    linha.Append(RegC170.ALIQ_ST.Trim & "|")
                    linha.Append(RegC170.VL_ICMS_ST.Trim & "|")
                    linha.Append(RegC170.IND_APUR.Trim & "|")
                    linha.Append(RegC170.CST_IPI.Trim & "|")
                    linha.Append(RegC170.COD_ENQ.Trim & "|")
                    linha.Append(RegC170.VL_BC_IPI.Trim & "|")
                    linha.Append(RegC170.ALIQ_IPI.Trim & "|")
                    linha.Append(RegC170.VL_IPI.Trim & "|")
                    linha.Append(RegC170.CST_PIS.Trim & "|")
                    linha.Append(RegC170.VL_BC_PIS.Trim & "|")
                    linha.Append(RegC170.ALIQ_PIS.Trim & "|")
                    linha.Append(RegC170.QUANT_BC_PIS.Trim & "|")
                    linha.Append(RegC170.ALIQ_PIS_QUANT.Trim & "|")
                    linha.Append(RegC170.VL_PIS.Trim & "|")
                    linha.Append(RegC170.CST_COFINS.Trim & "|")
                    linha.Append(RegC170.VL_BC_COFINS.Trim & "|")
                    linha.Append(RegC170.ALIQ_COFINS.Trim & "|")
                    linha.Append(RegC170.QUANT_BC_COFINS.Trim & "|")
                    linha.Append(RegC170.ALIQ_COFINS_QUANT.Trim & "|")
                    linha.Append(RegC170.VL_COFINS.Trim & "|")
                    linha.Append(RegC170.COD_CTA & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ' The C170 row sums lines from every C100 under every C010, so it equals the
                    ' number of C170 lines written. Items rejected by ExeFiltro170 are left out of
                    ' it.
                    VrRows = RsTemp.Select("REG_BLC ='" & RegC170.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = RegC170.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1

                        RsTemp.Rows.Add(LinDados)
                    Else
                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ' Block C rises once for each C170 written, in step with the C170 row.
                    ContadorRegistroC += 1

                Next
            Next
            ' C198 through C609 sit inside the C010 loop but come from _moEPCD, with no branch of
            ' their own: they are written once, under the first C010.
            If Reg010 Is _moEPCD.C010.First Then
            ' C198 writes NUM_PROC trimmed and IND_PROC untrimmed after REG.
            If _moEPCD.C198 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C198.REG.Trim & "|")
                linha.Append(_moEPCD.C198.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.C198.IND_PROC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                ' This part runs once per call, so the C198 row reads 1 after one call and 2 after
                ' a second call made without Clear.
                SomaRegistro9900(_moEPCD.C198.REG)
            End If
            If _moEPCD.C199 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C199.REG.Trim & "|")
                linha.Append(_moEPCD.C199.COD_DOC_IMP.Trim & "|")
                linha.Append(_moEPCD.C199.NUM_DOC_IMP.Trim & "|")
                linha.Append(_moEPCD.C199.VL_PIS_IMP.Trim & "|")
                linha.Append(_moEPCD.C199.VL_COFINS_IMP.Trim & "|")
                ' C199 writes five fields after REG. NUM_ACDRAW, the fifth, is joined without
                ' Trim.
                linha.Append(_moEPCD.C199.NUM_ACDRAW & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C199.REG)
            End If
            ' C188 is written after C199 here. Output follows these If blocks in source order, so
            ' moving a block moves its line within block C.
            If _moEPCD.C188 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C188.REG.Trim & "|")
                linha.Append(_moEPCD.C188.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.C188.IND_PROC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C188.REG)
            End If
            ' C380 writes seven fields after REG, from COD_MOD to VL_DOC_CANC. VL_DOC_CANC is
            ' joined untrimmed.
            If _moEPCD.C380 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C380.REG.Trim & "|")
                linha.Append(_moEPCD.C380.COD_MOD.Trim & "|")
                linha.Append(_moEPCD.C380.DT_DOC_INI.Trim & "|")
                linha.Append(_moEPCD.C380.DT_DOC_FIN.Trim & "|")
                linha.Append(_moEPCD.C380.NUM_DOC_INI.Trim & "|")
                linha.Append(_moEPCD.C380.NUM_DOC_FIN.Trim & "|")
                linha.Append(_moEPCD.C380.VL_DOC.Trim & "|")
                linha.Append(_moEPCD.C380.VL_DOC_CANC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C380.REG)
            End If
            ' C381 and C385 share one layout, for PIS and COFINS respectively. Each writes nine
            ' fields after REG, with COD_CTA last and untrimmed.
            If _moEPCD.C381 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C381.REG.Trim & "|")
                linha.Append(_moEPCD.C381.CST_PIS.Trim & "|")
                linha.Append(_moEPCD.C381.COD_ITEM.Trim & "|")
                linha.Append(_moEPCD.C381.VL_ITEM.Trim & "|")
                linha.Append(_moEPCD.C381.VL_BC_PIS.Trim & "|")
                linha.Append(_moEPCD.C381.ALIQ_PIS.Trim & "|")
                linha.Append(_moEPCD.C381.QUANT_BC_PIS.Trim & "|")
                linha.Append(_moEPCD.C381.ALIQ_PIS_QUANT.Trim & "|")
                linha.Append(_moEPCD.C381.VL_PIS.Trim & "|")
                linha.Append(_moEPCD.C381.COD_CTA & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C381.REG)
            End If

            If _moEPCD.C385 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C385.REG.Trim & "|")
                linha.Append(_moEPCD.C385.CST_COFINS.Trim & "|")
                linha.Append(_moEPCD.C385.COD_ITEM.Trim & "|")
                linha.Append(_moEPCD.C385.VL_ITEM.Trim & "|")
                linha.Append(_moEPCD.C385.VL_BC_COFINS.Trim & "|")
                linha.Append(_moEPCD.C385.ALIQ_COFINS.Trim & "|")
                linha.Append(_moEPCD.C385.QUANT_BC_COFINS.Trim & "|")
                linha.Append(_moEPCD.C385.ALIQ_COFINS_QUANT.Trim & "|")
                linha.Append(_moEPCD.C385.VL_COFINS.Trim & "|")
                linha.Append(_moEPCD.C385.COD_CTA & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C385.REG)
            End If
            ' C395 writes seven fields after REG, from COD_MOD to VL_DOC, and leaves VL_DOC
            ' untrimmed.
            If _moEPCD.C395 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C395.REG.Trim & "|")
                linha.Append(_moEPCD.C395.COD_MOD.Trim & "|")
                linha.Append(_moEPCD.C395.COD_PART.Trim & "|")
                linha.Append(_moEPCD.C395.SER.Trim & "|")
                linha.Append(_moEPCD.C395.SUB_SER.Trim & "|")
                linha.Append(_moEPCD.C395.NUM_DOC.Trim & "|")
                linha.Append(_moEPCD.C395.DT_DOC.Trim & "|")
                linha.Append(_moEPCD.C395.VL_DOC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C395.REG)
            End If
            ' C396 puts PIS and COFINS in one line: thirteen fields after REG, from COD_ITEM to
            ' COD_CTA, with COD_CTA untrimmed.
            If _moEPCD.C396 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C396.REG.Trim & "|")
                linha.Append(_moEPCD.C396.COD_ITEM.Trim & "|")
                linha.Append(_moEPCD.C396.VL_ITEM.Trim & "|")
                linha.Append(_moEPCD.C396.VL_DESC.Trim & "|")
                linha.Append(_moEPCD.C396.NAT_BC_CRED.Trim & "|")
                linha.Append(_moEPCD.C396.CST_PIS.Trim & "|")
                linha.Append(_moEPCD.C396.VL_BC_PIS.Trim & "|")
                linha.Append(_moEPCD.C396.ALIQ_PIS.Trim & "|")
                linha.Append(_moEPCD.C396.VL_PIS.Trim & "|")
                linha.Append(_moEPCD.C396.CST_COFINS.Trim & "|")
                linha.Append(_moEPCD.C396.VL_BC_COFINS.Trim & "|")
                linha.Append(_moEPCD.C396.ALIQ_COFINS.Trim & "|")
                linha.Append(_moEPCD.C396.VL_COFINS.Trim & "|")
                linha.Append(_moEPCD.C396.COD_CTA & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C396.REG)
            End If
            ' C400 is the only collection in this shared part checked for Nothing. When it is
            ' Nothing, the whole C400, C405, C481 and C485 tree is skipped and C489 onward still
            ' runs.
            If IsNothing(_moEPCD.C400) = False Then
                For Each RegC400 As RegC400 In _moEPCD.C400
                    ' COD_FILIAL_FINAL is set from this C400 before its C405, C481 and C485
                    ' filters are enumerated. All three use ExeFiltroC400 and read _Reg100 as
                    ' it is at that moment.
                    _Reg100.COD_FILIAL_FINAL = RegC400.COD_ID

                    linha.Append("|" & RegC400.REG.Trim & "|")
                    linha.Append(RegC400.COD_MOD.Trim & "|")
                    linha.Append(RegC400.ECF_MOD.Trim & "|")
                    linha.Append(RegC400.ECF_FAB.Trim & "|")
                    ' C400 writes COD_MOD, ECF_MOD, ECF_FAB and ECF_CX after REG. ECF_CX, the
                    ' last, is untrimmed.
                    linha.Append(RegC400.ECF_CX & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ' The C400 row uses add-or-raise, so two C400 items leave it at 2.
                    VrRows = RsTemp.Select("REG_BLC ='" & RegC400.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = RegC400.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(LinDados)
                    Else

                        VrRows(0)("QTD_REG_BLC") += 1
                    End If

                    ' The C400 line is counted before its C405 children are written. Totals are
                    ' the same either way, since each line adds one.
                    ContadorRegistroC += 1
                    ' Only the C405 items accepted by ExeFiltroC400 are written, along with
                    ' their C481 and C485 children.
                    For Each RegC405 As RegC405 In RegC400.C405.Where(AddressOf _Reg100.ExeFiltroC400)
                        ' C405 writes six fields after REG, ending with VL_BRT untrimmed.
                        linha.Append("|" & RegC405.REG.Trim & "|")
                        linha.Append(RegC405.DT_DOC.Trim & "|")
                        linha.Append(RegC405.CRO.Trim & "|")
                        linha.Append(RegC405.CRZ.Trim & "|")
                        linha.Append(RegC405.NUM_COO_FIN.Trim & "|")
                        linha.Append(RegC405.GT_FIN.Trim & "|")
                        linha.Append(RegC405.VL_BRT & "|" & Environment.NewLine)

                        arquivo.Flush()
                        arquivo.Write(linha)
                        linha.Remove(0, linha.Length)

                        ' The C405 row counts only the C405 lines the filter accepted, summed over
                        ' all C400 items.
                        VrRows = RsTemp.Select("REG_BLC ='" & RegC405.REG.Trim & "'")

                        If VrRows.Length = 0 Then
                            LinDados = RsTemp.NewRow
                            LinDados.Item("Reg") = "9900"
                            LinDados.Item("REG_BLC") = RegC405.REG.Trim
                            LinDados.Item("QTD_REG_BLC") = 1

                            RsTemp.Rows.Add(LinDados)
                        Else
                            VrRows(0)("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                        ' Within one C405, all C481 lines are written before any C485 line,
                        ' because the two loops run one after the other.
                        For Each RegC481 As RegC481 In RegC405.C481.Where(AddressOf _Reg100.ExeFiltroC400)
                            linha.Append("|" & RegC481.REG.Trim & "|")
                            ' C481 writes nine fields after REG. Here COD_ITEM comes after VL_PIS
                            ' and before the untrimmed COD_CTA.
                            linha.Append(RegC481.CST_PIS.Trim & "|")
                            linha.Append(RegC481.VL_ITEM.Trim & "|")
                            linha.Append(RegC481.VL_BC_PIS.Trim & "|")
                            linha.Append(RegC481.ALIQ_PIS.Trim & "|")
                            linha.Append(RegC481.QUANT_BC_PIS.Trim & "|")
                            linha.Append(RegC481.ALIQ_PIS_QUANT.Trim & "|")
                            linha.Append(RegC481.VL_PIS.Trim & "|")
                            linha.Append(RegC481.COD_ITEM.Trim & "|")
                            linha.Append(RegC481.COD_CTA & "|" & Environment.NewLine)

                            arquivo.Flush()
                            arquivo.Write(linha)
                            linha.Remove(0, linha.Length)

                            ' The C481 row grows by one for each C481 written under any C405.
                            VrRows = RsTemp.Select("REG_BLC ='" & RegC481.REG.Trim & "'")
                            If VrRows.Length = 0 Then
                                LinDados = RsTemp.NewRow
                                LinDados.Item("Reg") = "9900"
                                LinDados.Item("REG_BLC") = RegC481.REG.Trim
                                LinDados.Item("QTD_REG_BLC") = 1

                                RsTemp.Rows.Add(LinDados)
                            Else
                                VrRows(0)("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                        ' C485 mirrors C481 for COFINS: nine fields after REG, with COD_ITEM
                        ' before the untrimmed COD_CTA.
                        For Each RegC485 As RegC485 In RegC405.C485.Where(AddressOf _Reg100.ExeFiltroC400)
                            linha.Append("|" & RegC485.REG.Trim & "|")
                            linha.Append(RegC485.CST_COFINS.Trim & "|")
                            linha.Append(RegC485.VL_ITEM.Trim & "|")
                            linha.Append(RegC485.VL_BC_COFINS.Trim & "|")
                            linha.Append(RegC485.ALIQ_COFINS.Trim & "|")
                            linha.Append(RegC485.QUANT_BC_COFINS.Trim & "|")
                            linha.Append(RegC485.ALIQ_COFINS_QUANT.Trim & "|")
                            linha.Append(RegC485.VL_COFINS.Trim & "|")
                            linha.Append(RegC485.COD_ITEM.Trim & "|")
                            linha.Append(RegC485.COD_CTA & "|" & Environment.NewLine)

                            arquivo.Flush()
                            arquivo.Write(linha)
                            linha.Remove(0, linha.Length)

                            VrRows = RsTemp.Select("REG_BLC ='" & RegC485.REG.Trim & "'")
                            If VrRows.Length = 0 Then
                                LinDados = RsTemp.NewRow
                                LinDados.Item("Reg") = "9900"
                                LinDados.Item("REG_BLC") = RegC485.REG.Trim
                                LinDados.Item("QTD_REG_BLC") = 1

                                RsTemp.Rows.Add(LinDados)
                            Else
                                VrRows(0)("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1

                        Next

                    Next

                Next
            End If
            ' C489 comes after the whole C400 tree, so when C400 has items it follows the last
            ' C485 line in the file.
            If _moEPCD.C489 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C489.REG.Trim & "|")
                linha.Append(_moEPCD.C489.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.C489.IND_PROC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C489.REG)

            End If
            ' C490 writes DT_DOC_INI and DT_DOC_FIN trimmed, and COD_MOD untrimmed.
            If _moEPCD.C490 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C490.REG.Trim & "|")
                linha.Append(_moEPCD.C490.DT_DOC_INI.Trim & "|")
                linha.Append(_moEPCD.C490.DT_DOC_FIN.Trim & "|")
                linha.Append(_moEPCD.C490.COD_MOD & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C490.REG)

            End If
            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' C499 has the same two-field shape as C489 and C198: NUM_PROC trimmed, IND_PROC
            ' untrimmed.
            If _moEPCD.C499 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C499.REG.Trim & "|")
                linha.Append(_moEPCD.C499.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.C499.IND_PROC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C499.REG)

            End If
            ' Each C500 is written with its C501 and C505 children.
            For Each RegC500 As RegC500 In _moEPCD.C500
                ' C500 is enumerated without a Nothing check, unlike C400. Each C500 writes
                ' fourteen fields after REG, ending with the untrimmed CHV_DOCe.
                linha.Append("|" & RegC500.REG.Trim & "|")
                linha.Append(RegC500.COD_PART.Trim & "|")
                linha.Append(RegC500.COD_MOD.Trim & "|")
                linha.Append(RegC500.COD_SIT.Trim & "|")
                linha.Append(RegC500.SER.Trim & "|")
                linha.Append(RegC500.SUBSER.Trim & "|")
                linha.Append(RegC500.NUM_DOC.Trim & "|")
                linha.Append(RegC500.DT_DOC.Trim & "|")
                linha.Append(RegC500.DT_ENT.Trim & "|")
                linha.Append(RegC500.VL_DOC.Trim & "|")
                linha.Append(RegC500.VL_ICMS.Trim & "|")
                linha.Append(RegC500.COD_INF.Trim & "|")
                linha.Append(RegC500.VL_PIS.Trim & "|")
                linha.Append(RegC500.VL_COFINS.Trim & "|")
                linha.Append(RegC500.CHV_DOCe & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ' The C500 row follows add-or-raise, one for each C500 written.
                VrRows = RsTemp.Select("REG_BLC ='" & RegC500.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegC500.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else

                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroC += 1

                ' C501 lines belong to this C500. Each writes seven fields after REG, with COD_CTA
                ' untrimmed.
                For Each RegC501 As RegC501 In RegC500.C501
                    linha.Append("|" & RegC501.REG.Trim & "|")
                    linha.Append(RegC501.CST_PIS.Trim & "|")
                    linha.Append(RegC501.VL_ITEM.Trim & "|")
                    linha.Append(RegC501.NAT_BC_CRED.Trim & "|")
                    linha.Append(RegC501.VL_BC_PIS.Trim & "|")
                    linha.Append(RegC501.ALIQ_PIS.Trim & "|")
                    linha.Append(RegC501.VL_PIS.Trim & "|")
                    linha.Append(RegC501.COD_CTA & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    VrRows = RsTemp.Select("REG_BLC ='" & RegC501.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = RegC501.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(LinDados)
                    Else

                        VrRows(0)("QTD_REG_BLC") += 1
                    End If

                    ContadorRegistroC += 1
                Next
                ' C505 mirrors C501 for COFINS with seven fields. All C501 lines of a C500 are
                ' written before its C505 lines.
                For Each RegC505 As RegC505 In RegC500.C505
                    linha.Append("|" & RegC505.REG.Trim & "|")
                    linha.Append(RegC505.CST_COFINS.Trim & "|")
                    linha.Append(RegC505.VL_ITEM.Trim & "|")
                    linha.Append(RegC505.NAT_BC_CRED.Trim & "|")
                    linha.Append(RegC505.VL_BC_COFINS.Trim & "|")
                    linha.Append(RegC505.ALIQ_COFINS.Trim & "|")
                    linha.Append(RegC505.VL_COFINS.Trim & "|")
                    linha.Append(RegC505.COD_CTA & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    VrRows = RsTemp.Select("REG_BLC ='" & RegC505.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = RegC505.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1

                        RsTemp.Rows.Add(LinDados)
                    Else

                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ' Each C505 adds one to block C, just as each C501 did.
                    ContadorRegistroC += 1
                Next

            Next
            ' C509 follows the last C500 tree and has the two-field shape NUM_PROC, IND_PROC.
            If _moEPCD.C509 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C509.REG.Trim & "|")
                linha.Append(_moEPCD.C509.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.C509.IND_PROC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C509.REG)

            End If
            ' C600 writes 21 fields after REG, from COD_MOD to VL_COFINS. Only VL_COFINS is
            ' untrimmed.
            If _moEPCD.C600 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C600.REG.Trim & "|")
                linha.Append(_moEPCD.C600.COD_MOD.Trim & "|")
                linha.Append(_moEPCD.C600.COD_MUN.Trim & "|")
                linha.Append(_moEPCD.C600.SER.Trim & "|")
                linha.Append(_moEPCD.C600.SUBSER.Trim & "|")
                linha.Append(_moEPCD.C600.COD_CONS.Trim & "|")
                linha.Append(_moEPCD.C600.QTD_CONS.Trim & "|")
                linha.Append(_moEPCD.C600.QTD_CANC.Trim & "|")
                linha.Append(_moEPCD.C600.DT_DOC.Trim & "|")
                linha.Append(_moEPCD.C600.VL_DOC.Trim & "|")
                linha.Append(_moEPCD.C600.VL_DESC.Trim & "|")
                linha.Append(_moEPCD.C600.CONS.Trim & "|")
                linha.Append(_moEPCD.C600.VL_FORN.Trim & "|")
                linha.Append(_moEPCD.C600.VL_SERV_NT.Trim & "|")
                linha.Append(_moEPCD.C600.VL_TERC.Trim & "|")
                linha.Append(_moEPCD.C600.VL_DA.Trim & "|")
                linha.Append(_moEPCD.C600.VL_BC_ICMS.Trim & "|")
                linha.Append(_moEPCD.C600.VL_ICMS.Trim & "|")
                linha.Append(_moEPCD.C600.VL_BC_ICMS_ST.Trim & "|")
                linha.Append(_moEPCD.C600.VL_ICMS_ST.Trim & "|")
                linha.Append(_moEPCD.C600.VL_PIS.Trim & "|")
                linha.Append(_moEPCD.C600.VL_COFINS & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C600.REG)
            End If
            ' C601 writes six fields after REG: CST_PIS, VL_ITEM, VL_BC_PIS, ALIQ_PIS, VL_PIS and
            ' an untrimmed COD_CTA.
            If _moEPCD.C601 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C601.REG.Trim & "|")
                linha.Append(_moEPCD.C601.CST_PIS.Trim & "|")
                linha.Append(_moEPCD.C601.VL_ITEM.Trim & "|")
                linha.Append(_moEPCD.C601.VL_BC_PIS.Trim & "|")
                linha.Append(_moEPCD.C601.ALIQ_PIS.Trim & "|")
                linha.Append(_moEPCD.C601.VL_PIS.Trim & "|")
                linha.Append(_moEPCD.C601.COD_CTA & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C601.REG)
            End If
            ' C605 is the COFINS counterpart of C601, with the same six-field shape.
            If _moEPCD.C605 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C605.REG.Trim & "|")
                linha.Append(_moEPCD.C605.CST_COFINS.Trim & "|")
                linha.Append(_moEPCD.C605.VL_ITEM.Trim & "|")
                linha.Append(_moEPCD.C605.VL_BC_COFINS.Trim & "|")
                linha.Append(_moEPCD.C605.ALIQ_COFINS.Trim & "|")
                linha.Append(_moEPCD.C605.VL_COFINS.Trim & "|")
                linha.Append(_moEPCD.C605.COD_CTA & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C605.REG)
            End If

            ' C609 is the last record of the part written once per call, just before the C010 line
            ' is counted.
            If _moEPCD.C609 IsNot Nothing Then
                linha.Append("|" & _moEPCD.C609.REG.Trim & "|")
                linha.Append(_moEPCD.C609.NUM_PROC.Trim & "|")
                linha.Append(_moEPCD.C609.IND_PROC & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ContadorRegistroC += 1
                SomaRegistro9900(_moEPCD.C609.REG)

            End If
            End If
            ' Counts the C010 line written at the top of this iteration, once per C010.
            ContadorRegistroC += 1
        Next
        If _moEPCD.C990 IsNot Nothing Then
            ' Adds one for the C990 line itself before the total is printed.
            ContadorRegistroC += 1
            linha.Append("|" & _moEPCD.C990.REG.Trim & "|")
            linha.Append(ContadorRegistroC.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' A C990 row found here means an earlier call added one, and its count is then raised
            ' by one.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.C990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.C990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
        End If
        'BLOCO D

        If _moEPCD.D001 IsNot Nothing Then
            ' Block D starts here. ContadorRegistroD counts its lines, and D990 prints that total.
            linha.Append("|" & _moEPCD.D001.REG.Trim & "|")
            linha.Append(_moEPCD.D001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' A D001 row found again is raised by one. A001 and C001 are left as they were in that
            ' case.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.D001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.D001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroD += 1
        End If
        ' D010 is the only D collection checked for Nothing. D100 and D500 below are
        ' enumerated without a check.
        If IsNothing(_moEPCD.D010) = False Then
            ' Each D010 writes REG and CNPJ and is then followed by its branch's D100 and D500
            ' trees and the shared D records.
            For Each RegD010 As RegD010 In _moEPCD.D010
                linha.Append("|" & RegD010.REG.Trim & "|")
                linha.Append(RegD010.CNPJ.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ' The D010 row uses add-or-raise, so two D010 items leave it at 2. Its count comes
                ' from the lines written, not from a caller-supplied total as for C010.
                VrRows = RsTemp.Select("REG_BLC ='" & RegD010.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegD010.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1

                    RsTemp.Rows.Add(LinDados)
                Else

                    VrRows(0)("QTD_REG_BLC") += 1
                End If

                ' The D010 line is counted right after it is written, before its children, unlike
                ' C010, which is counted at the end of its iteration.
                ContadorRegistroD += 1
                ' Only the D100 of this D010's branch (same COD_FILIAL) are written here, each
                ' with its D101 and D105 children.
                For Each RegD100 As RegD100 In _moEPCD.D100.Where(Function(a) a.COD_FILIAL = RegD010.COD_FILIAL)
                    ' The Where above scans all of D100 once for each D010, so n D010 and m D100
                    ' make n × m comparisons. A D100 whose COD_FILIAL matches no D010 is never
                    ' written. D100 writes 22 fields after REG.
                    linha.Append("|" & RegD100.REG.Trim & "|")
                    linha.Append(RegD100.IND_OPER.Trim & "|")
                    linha.Append(RegD100.IND_EMIT.Trim & "|")
                    linha.Append(RegD100.COD_PART.Trim & "|")
                    linha.Append(RegD100.COD_MOD.Trim & "|")
                    linha.Append(RegD100.COD_SIT.Trim & "|")
                    linha.Append(RegD100.SER.Trim & "|")
                    linha.Append(RegD100.SUBSER.Trim & "|")
                    linha.Append(RegD100.NUM_DOC.Trim & "|")
                    linha.Append(RegD100.CHV_CTE.Trim & "|")
                    linha.Append(RegD100.DT_DOC.Trim & "|")
                    linha.Append(RegD100.DT_A_P.Trim & "|")
                    linha.Append(RegD100.TP_CTe.Trim & "|")
                    linha.Append(RegD100.CHV_CTE_REF.Trim & "|")
                    linha.Append(RegD100.VL_DOC.Trim & "|")
                    linha.Append(RegD100.VL_DESC.Trim & "|")
                    linha.Append(RegD100.IND_FRT.Trim & "|")
                    linha.Append(RegD100.VL_SERV.Trim & "|")
                    linha.Append(RegD100.VL_BC_ICMS.Trim & "|")
                    linha.Append(RegD100.VL_ICMS.Trim & "|")
                    linha.Append(RegD100.VL_NT.Trim & "|")
                    linha.Append(RegD100.COD_INF.Trim & "|")
                    linha.Append(RegD100.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ' The D100 row sums the lines written under all D010 items.
                    VrRows = RsTemp.Select("REG_BLC ='" & RegD100.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = RegD100.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1

                        RsTemp.Rows.Add(LinDados)
                    Else

                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroD += 1
                    ' D101 lines belong to this D100 and write eight fields after REG. COD_CTA is
                    ' trimmed here, unlike the last fields of the C records.
                    For Each RegD101 As RegD101 In RegD100.D101
                        linha.Append("|" & RegD101.REG.Trim & "|")
                        linha.Append(RegD101.IND_NAT_FRT.Trim & "|")
                        linha.Append(RegD101.VL_ITEM.Trim & "|")
                        linha.Append(RegD101.CST_PIS.Trim & "|")
                        linha.Append(RegD101.NAT_BC_CRED.Trim & "|")
                        linha.Append(RegD101.VL_BC_PIS.Trim & "|")
                        linha.Append(RegD101.ALIQ_PIS.Trim & "|")
                        linha.Append(RegD101.VL_PIS.Trim & "|")
                        linha.Append(RegD101.COD_CTA.Trim & "|" & Environment.NewLine)

                        arquivo.Flush()
                        arquivo.Write(linha)
                        linha.Remove(0, linha.Length)

                        ' The D101 row grows by one for each D101 under any D100.
                        VrRows = RsTemp.Select("REG_BLC ='" & RegD101.REG.Trim & "'")
                        If VrRows.Length = 0 Then
                            LinDados = RsTemp.NewRow
                            LinDados.Item("Reg") = "9900"
                            LinDados.Item("REG_BLC") = RegD101.REG.Trim
                            LinDados.Item("QTD_REG_BLC") = 1

                            RsTemp.Rows.Add(LinDados)
                        Else

                            VrRows(0)("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroD += 1

                    Next
                    ' D105 is the COFINS counterpart of D101, with eight fields. All D101 lines of
                    ' a D100 come before its D105 lines.
                    For Each RegD105 As RegD105 In RegD100.D105
                        linha.Append("|" & RegD105.REG.Trim & "|")
                        linha.Append(RegD105.IND_NAT_FRT.Trim & "|")
                        linha.Append(RegD105.VL_ITEM.Trim & "|")
                        linha.Append(RegD105.CST_COFINS.Trim & "|")
                        linha.Append(RegD105.NAT_BC_CRED.Trim & "|")
                        linha.Append(RegD105.VL_BC_COFINS.Trim & "|")
                        linha.Append(RegD105.ALIQ_COFINS.Trim & "|")
                        linha.Append(RegD105.VL_COFINS.Trim & "|")
                        linha.Append(RegD105.COD_CTA.Trim & "|" & Environment.NewLine)

                        arquivo.Flush()
                        arquivo.Write(linha)
                        linha.Remove(0, linha.Length)

                        ' The D105 row follows the same add-or-raise rule as D101.
                        VrRows = RsTemp.Select("REG_BLC ='" & RegD105.REG.Trim & "'")
                        If VrRows.Length = 0 Then
                            LinDados = RsTemp.NewRow
                            LinDados.Item("Reg") = "9900"
                            LinDados.Item("REG_BLC") = RegD105.REG.Trim
                            LinDados.Item("QTD_REG_BLC") = 1

                            RsTemp.Rows.Add(LinDados)
                        Else
                            VrRows(0)("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroD += 1

                    Next
                Next
                ' D111 through D609, apart from the D500 loop, are single members of _moEPCD
                ' and are written again under every D010.
                If _moEPCD.D111 IsNot Nothing Then
                    ' D111 writes NUM_PROC and IND_PROC, both trimmed. For "7" and "1" the line is
                    ' |D111|7|1|.
                    linha.Append("|" & _moEPCD.D111.REG.Trim & "|")
                    linha.Append(_moEPCD.D111.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.D111.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    ' With two D010 items and D111 present, D111 is written twice and its row
                    ' reads 2.
                    SomaRegistro9900(_moEPCD.D111.REG)
                End If
                ' D200 writes ten fields after REG. Its 9900 row is kept by an inline Select
                ' rather than SomaRegistro9900, but the effect is the same add-or-raise.
                If _moEPCD.D200 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.D200.REG.Trim & "|")
                    linha.Append(_moEPCD.D200.COD_MOD.Trim & "|")
                    linha.Append(_moEPCD.D200.COD_SIT.Trim & "|")
                    linha.Append(_moEPCD.D200.SER.Trim & "|")
                    linha.Append(_moEPCD.D200.SUBSER.Trim & "|")
                    linha.Append(_moEPCD.D200.NUM_DOC_INI.Trim & "|")
                    linha.Append(_moEPCD.D200.NUM_DOC_FIN.Trim & "|")
                    linha.Append(_moEPCD.D200.CFOP.Trim & "|")
                    linha.Append(_moEPCD.D200.DT_REF.Trim & "|")
                    linha.Append(_moEPCD.D200.VL_DOC.Trim & "|")
                    linha.Append(_moEPCD.D200.VL_DESC.Trim & "|" & Environment.NewLine)


                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.D200.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = _moEPCD.D200.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(LinDados)
                    Else

                        VrRows(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroD += 1

                End If
                ' D201 writes six fields after REG, from CST_PIS to COD_CTA, and is summed by
                ' SomaRegistro9900.
                If _moEPCD.D201 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.D201.REG.Trim & "|")
                    linha.Append(_moEPCD.D201.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.D201.VL_ITEM.Trim & "|")
                    linha.Append(_moEPCD.D201.VL_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.D201.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.D201.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.D201.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D201.REG)
                End If
                ' D205 mirrors D201 for COFINS, with six fields.
                If _moEPCD.D205 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.D205.REG.Trim & "|")
                    linha.Append(_moEPCD.D205.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D205.VL_ITEM.Trim & "|")
                    linha.Append(_moEPCD.D205.VL_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D205.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D205.VL_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D205.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D205.REG)
                End If
                ' D209 carries NUM_PROC and IND_PROC, both trimmed.
                If _moEPCD.D209 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.D209.REG.Trim & "|")
                    linha.Append(_moEPCD.D209.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.D209.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D209.REG)

                End If
                ' D300 is written once per D010 when present and carries the PIS and COFINS values
                ' in one line.
                If _moEPCD.D300 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D300.REG.Trim & "|")
                    linha.Append(_moEPCD.D300.COD_MOD.Trim & "|")
                    linha.Append(_moEPCD.D300.SER.Trim & "|")
                    linha.Append(_moEPCD.D300.SUBSER.Trim & "|")
                    linha.Append(_moEPCD.D300.NUM_DOC_INI.Trim & "|")
                    linha.Append(_moEPCD.D300.NUM_DOC_FIN.Trim & "|")
                    linha.Append(_moEPCD.D300.CFOP.Trim & "|")
                    linha.Append(_moEPCD.D300.DT_REF.Trim & "|")
                    linha.Append(_moEPCD.D300.VL_DOC.Trim & "|")
                    linha.Append(_moEPCD.D300.VL_DESC.Trim & "|")
                    linha.Append(_moEPCD.D300.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.D300.VL_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.D300.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.D300.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.D300.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D300.VL_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D300.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D300.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D300.REG)

                End If
                ' D309 follows D300 with NUM_PROC and IND_PROC.
                If _moEPCD.D309 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D309.REG.Trim & "|")
                    linha.Append(_moEPCD.D309.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.D309.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D309.REG)

                End If
                ' D350 writes 22 fields after REG, from COD_MOD to COD_CTA, all trimmed.
                If _moEPCD.D350 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D350.REG.Trim & "|")
                    linha.Append(_moEPCD.D350.COD_MOD.Trim & "|")
                    linha.Append(_moEPCD.D350.ECF_MOD.Trim & "|")
                    linha.Append(_moEPCD.D350.ECF_FAB.Trim & "|")
                    linha.Append(_moEPCD.D350.DT_DOC.Trim & "|")
                    linha.Append(_moEPCD.D350.CRO.Trim & "|")
                    linha.Append(_moEPCD.D350.CRZ.Trim & "|")
                    linha.Append(_moEPCD.D350.NUM_COO_FIN.Trim & "|")
                    linha.Append(_moEPCD.D350.GT_FIN.Trim & "|")
                    linha.Append(_moEPCD.D350.VL_BRT.Trim & "|")
                    linha.Append(_moEPCD.D350.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.D350.VL_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.D350.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.D350.QUANT_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.D350.ALIQ_PIS_QUANT.Trim & "|")
                    linha.Append(_moEPCD.D350.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.D350.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D350.VL_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D350.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D350.QUANT_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D350.ALIQ_COFINS_QUANT.Trim & "|")
                    linha.Append(_moEPCD.D350.VL_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D350.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D350.REG)


                End If
                ' D359 follows D350 with NUM_PROC and IND_PROC.
                If _moEPCD.D359 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D359.REG.Trim & "|")
                    linha.Append(_moEPCD.D359.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.D359.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D359.REG)

                End If
                ' As with D100, only D500 items whose COD_FILIAL equals this D010's are written.
                ' The lambda reads RegD010 of the current iteration while this loop runs.
                For Each RegD500 As RegD500 In _moEPCD.D500.Where(Function(a) a.COD_FILIAL = RegD010.COD_FILIAL)
                    linha.Append("|" & RegD500.REG.Trim & "|")
                    linha.Append(RegD500.IND_OPER.Trim & "|")
                    linha.Append(RegD500.IND_EMIT.Trim & "|")
                    linha.Append(RegD500.COD_PART.Trim & "|")
                    linha.Append(RegD500.COD_MOD.Trim & "|")
                    linha.Append(RegD500.COD_SIT.Trim & "|")
                    linha.Append(RegD500.SER.Trim & "|")
                    linha.Append(RegD500.SUBSER.Trim & "|")
                    linha.Append(RegD500.NUM_DOC.Trim & "|")
                    linha.Append(RegD500.DT_DOC.Trim & "|")
                    linha.Append(RegD500.DT_A_P.Trim & "|")
                    linha.Append(RegD500.VL_DOC.Trim & "|")
                    linha.Append(RegD500.VL_DESC.Trim & "|")
                    linha.Append(RegD500.VL_SERV.Trim & "|")
                    linha.Append(RegD500.VL_SERV_NT.Trim & "|")
                    linha.Append(RegD500.VL_TERC.Trim & "|")
                    linha.Append(RegD500.VL_DA.Trim & "|")
                    linha.Append(RegD500.VL_BC_ICMS.Trim & "|")
                    linha.Append(RegD500.VL_ICMS.Trim & "|")
                    linha.Append(RegD500.COD_INF.Trim & "|")
                    linha.Append(RegD500.VL_PIS.Trim & "|")
                    linha.Append(RegD500.VL_COFINS.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ' The D500 row sums the D500 lines written under all D010 items. Each D500 has
                    ' 21 fields after REG.
                    VrRows = RsTemp.Select("REG_BLC ='" & RegD500.REG.Trim & "'")
                    If VrRows.Length = 0 Then
                        LinDados = RsTemp.NewRow
                        LinDados.Item("Reg") = "9900"
                        LinDados.Item("REG_BLC") = RegD500.REG.Trim
                        LinDados.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(LinDados)

                    Else
                        VrRows(0)("QTD_REG_BLC") += 1

                    End If
                    ContadorRegistroD += 1

                    ' D501 lines belong to this D500 and write seven fields after REG, all
                    ' trimmed.
                    For Each RegD501 As RegD501 In RegD500.D501
                        linha.Append("|" & RegD501.REG.Trim & "|")
                        linha.Append(RegD501.CST_PIS.Trim & "|")
                        linha.Append(RegD501.VL_ITEM.Trim & "|")
                        linha.Append(RegD501.NAT_BC_CRED.Trim & "|")
                        linha.Append(RegD501.VL_BC_PIS.Trim & "|")
                        linha.Append(RegD501.ALIQ_PIS.Trim & "|")
                        linha.Append(RegD501.VL_PIS.Trim & "|")
                        linha.Append(RegD501.COD_CTA.Trim & "|" & Environment.NewLine)

                        arquivo.Flush()
                        arquivo.Write(linha)
                        linha.Remove(0, linha.Length)

                        VrRows = RsTemp.Select("REG_BLC ='" & RegD501.REG.Trim & "'")
                        If VrRows.Length = 0 Then
                            LinDados = RsTemp.NewRow
                            LinDados.Item("Reg") = "9900"
                            LinDados.Item("REG_BLC") = RegD501.REG.Trim
                            LinDados.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(LinDados)

                        Else
                            VrRows(0)("QTD_REG_BLC") += 1

                        End If
                        ContadorRegistroD += 1

                    Next
                    ' D505 is the COFINS counterpart of D501. It follows all D501 lines of the
                    ' same D500.
                    For Each RegD505 As RegD505 In RegD500.D505
                        linha.Append("|" & RegD505.REG.Trim & "|")
                        linha.Append(RegD505.CST_COFINS.Trim & "|")
                        linha.Append(RegD505.VL_ITEM.Trim & "|")
                        linha.Append(RegD505.NAT_BC_CRED.Trim & "|")
                        linha.Append(RegD505.VL_BC_COFINS.Trim & "|")
                        linha.Append(RegD505.ALIQ_COFINS.Trim & "|")
                        linha.Append(RegD505.VL_COFINS.Trim & "|")
                        linha.Append(RegD505.COD_CTA.Trim & "|" & Environment.NewLine)

                        arquivo.Flush()
                        arquivo.Write(linha)
                        linha.Remove(0, linha.Length)

                        VrRows = RsTemp.Select("REG_BLC ='" & RegD505.REG.Trim & "'")
                        If VrRows.Length = 0 Then
                            LinDados = RsTemp.NewRow
                            LinDados.Item("Reg") = "9900"
                            LinDados.Item("REG_BLC") = RegD505.REG.Trim
                            LinDados.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(LinDados)

                        Else
                            VrRows(0)("QTD_REG_BLC") += 1

                        End If
                        ContadorRegistroD += 1
                    Next
                Next

                ' D509 is written after every D500 of this D010, once per D010 when present.
                If _moEPCD.D509 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D509.REG.Trim & "|")
                    linha.Append(_moEPCD.D509.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.D509.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D509.REG)


                End If
                ' D600 writes 18 fields after REG, from COD_MOD to VL_COFINS.
                If _moEPCD.D600 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D600.REG.Trim & "|")
                    linha.Append(_moEPCD.D600.COD_MOD.Trim & "|")
                    linha.Append(_moEPCD.D600.COD_MUN.Trim & "|")
                    linha.Append(_moEPCD.D600.SER.Trim & "|")
                    linha.Append(_moEPCD.D600.SUBSER.Trim & "|")
                    linha.Append(_moEPCD.D600.IND_REC.Trim & "|")
                    linha.Append(_moEPCD.D600.QTD_CONS.Trim & "|")
                    linha.Append(_moEPCD.D600.DT_DOC_INI.Trim & "|")
                    linha.Append(_moEPCD.D600.DT_DOC_FIN.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_DOC.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_DESC.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_SERV.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_SERV_NT.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_TERC.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_DA.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_BC_ICMS.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_ICMS.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.D600.VL_COFINS.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D600.REG)

                End If
                ' D601 writes eight fields after REG, from COD_CLASS to COD_CTA.
                If _moEPCD.D601 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D601.REG.Trim & "|")
                    linha.Append(_moEPCD.D601.COD_CLASS.Trim & "|")
                    linha.Append(_moEPCD.D601.VL_ITEM.Trim & "|")
                    linha.Append(_moEPCD.D601.VL_DESC.Trim & "|")
                    linha.Append(_moEPCD.D601.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.D601.VL_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.D601.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.D601.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.D601.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D601.REG)

                End If
                ' D605 mirrors D601 for COFINS with eight fields.
                If _moEPCD.D605 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.D605.REG.Trim & "|")
                    linha.Append(_moEPCD.D605.COD_CLASS.Trim & "|")
                    linha.Append(_moEPCD.D605.VL_ITEM.Trim & "|")
                    linha.Append(_moEPCD.D605.VL_DESC.Trim & "|")
                    linha.Append(_moEPCD.D605.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D605.VL_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D605.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D605.VL_COFINS.Trim & "|")
                    linha.Append(_moEPCD.D605.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D605.REG)

                End If
                ' D609 is the last record repeated under each D010 before the loop moves on.
                If _moEPCD.D609 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.D609.REG.Trim & "|")
                    linha.Append(_moEPCD.D609.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.D609.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroD += 1
                    SomaRegistro9900(_moEPCD.D609.REG)

                End If

            Next
        End If
        If _moEPCD.D990 IsNot Nothing Then
            ' Adds one for the D990 line itself.
            ContadorRegistroD += 1
            linha.Append("|" & _moEPCD.D990.REG.Trim & "|")
            linha.Append(ContadorRegistroD.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' A D990 row found here means an earlier call added one, and it is raised by one.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.D990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.D990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
        End If
        'Bloco F
        If _moEPCD.F001 IsNot Nothing Then
            ' Block F starts here. ContadorRegistroF counts its lines, and F990 prints that total.
            linha.Append("|" & _moEPCD.F001.REG.Trim & "|")
            linha.Append(_moEPCD.F001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The F001 row is created once and, like A001, not raised on a later call.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.F001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.F001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            End If

            ContadorRegistroF += 1
        End If
        ' When F010 is Nothing, no F100 and none of F111 to F800 are written, even if those
        ' members are set, because they all sit inside this If.
        If IsNothing(_moEPCD.F010) = False Then
            For Each RegF010 As RegF010 In _moEPCD.F010
                ' F010 writes only CNPJ after REG. F010 lines are counted and summed at once,
                ' before their F100 children.
                linha.Append("|" & RegF010.REG.Trim & "|")
                linha.Append(RegF010.CNPJ.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ' The F010 row is kept by SomaRegistro9900, so it ends equal to the number of F010
                ' lines written.
                ContadorRegistroF += 1
                SomaRegistro9900(RegF010.REG)

                ' Each F100 is written under the F010 of its own branch, as GerarArquivoTexto_Bloco_F does.
                For Each RegF100 As RegF100 In _moEPCD.F100.Where(Function(a) a.COD_FILIAL = RegF010.COD_FILIAL)
                    ' F100 writes 18 fields after REG, from IND_OPER to DESC_DOC_OPER. An F100
                    ' whose COD_FILIAL matches no F010 is never written.
                    linha.Append("|" & RegF100.REG.Trim & "|")
                    linha.Append(RegF100.IND_OPER.Trim & "|")
                    linha.Append(RegF100.COD_PART.Trim & "|")
                    linha.Append(RegF100.COD_ITEM.Trim & "|")
                    linha.Append(RegF100.DT_OPER.Trim & "|")
                    linha.Append(RegF100.VL_OPER.Trim & "|")
                    linha.Append(RegF100.CST_PIS.Trim & "|")
                    linha.Append(RegF100.VL_BC_PIS.Trim & "|")
                    linha.Append(RegF100.ALIQ_PIS.Trim & "|")
                    linha.Append(RegF100.VL_PIS.Trim & "|")
                    linha.Append(RegF100.CST_COFINS.Trim & "|")
                    linha.Append(RegF100.VL_BC_COFINS.Trim & "|")
                    linha.Append(RegF100.ALIQ_COFINS.Trim & "|")
                    linha.Append(RegF100.VL_COFINS.Trim & "|")
                    linha.Append(RegF100.NAT_BC_CRED.Trim & "|")
                    linha.Append(RegF100.IND_ORIG_CRED.Trim & "|")
                    linha.Append(RegF100.COD_CTA.Trim & "|")
                    linha.Append(RegF100.COD_CCUS.Trim & "|")
                    linha.Append(RegF100.DESC_DOC_OPER.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(RegF100.REG)
                Next
                ' F111 to F800 are single members of _moEPCD written inside the F010 loop, so each
                ' F010 repeats them. With two F010 items and F111 present, F111 is written twice
                ' and its row reads 2.
                If _moEPCD.F111 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F111.REG.Trim & "|")
                    linha.Append(_moEPCD.F111.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.F111.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F111.REG)
                End If

                ' F129 has the NUM_PROC, IND_PROC shape, both trimmed.
                If _moEPCD.F129 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F129.REG.Trim & "|")
                    linha.Append(_moEPCD.F129.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.F129.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)

                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F129.REG)
                End If
                ' F130 writes 20 fields after REG, from NAT_BC_CRED to DESC_BEM_IMOB.
                If _moEPCD.F130 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F130.REG.Trim & "|")
                    linha.Append(_moEPCD.F130.NAT_BC_CRED.Trim & "|")
                    linha.Append(_moEPCD.F130.IDENT_BEM_IMOB.Trim & "|")
                    linha.Append(_moEPCD.F130.IND_ORIG_CRED.Trim & "|")
                    linha.Append(_moEPCD.F130.IND_UTIL_BEM_IMOB.Trim & "|")
                    linha.Append(_moEPCD.F130.MES_OPER_AQUIS.Trim & "|")
                    linha.Append(_moEPCD.F130.VL_OPER_AQUIS.Trim & "|")
                    linha.Append(_moEPCD.F130.PARC_OPER_NAO_BC_CRED.Trim & "|")
                    linha.Append(_moEPCD.F130.VL_BC_CRED.Trim & "|")
                    linha.Append(_moEPCD.F130.IND_NR_PARC.Trim & "|")
                    linha.Append(_moEPCD.F130.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.F130.VL_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.F130.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.F130.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.F130.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F130.VL_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F130.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F130.VL_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F130.COD_CTA.Trim & "|")
                    linha.Append(_moEPCD.F130.COD_CCUS.Trim & "|")
                    linha.Append(_moEPCD.F130.DESC_BEM_IMOB.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F130.REG)
                End If
                ' F139 follows F130 with NUM_PROC and IND_PROC.
                If _moEPCD.F139 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F139.REG.Trim & "|")
                    linha.Append(_moEPCD.F139.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.F139.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F139.REG)

                End If
                ' F150 writes 13 fields after REG, ending with COD_CTA.
                If _moEPCD.F150 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F150.REG.Trim & "|")
                    linha.Append(_moEPCD.F150.NAT_BC_CRED.Trim & "|")
                    linha.Append(_moEPCD.F150.VL_TOT_EST.Trim & "|")
                    linha.Append(_moEPCD.F150.EST_IMP.Trim & "|")
                    linha.Append(_moEPCD.F150.VL_BC_EST.Trim & "|")
                    linha.Append(_moEPCD.F150.VL_BC_MEN_EST.Trim & "|")
                    linha.Append(_moEPCD.F150.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.F150.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.F150.VL_CRED_PIS.Trim & "|")
                    linha.Append(_moEPCD.F150.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F150.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F150.VL_CRED_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F150.DESC_EST.Trim & "|")
                    linha.Append(_moEPCD.F150.COD_CTA.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F150.REG)
                End If

                ' F200 writes 21 fields after REG, from IND_OPER to INF_COMP.
                If _moEPCD.F200 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F200.REG.Trim & "|")
                    linha.Append(_moEPCD.F200.IND_OPER.Trim & "|")
                    linha.Append(_moEPCD.F200.UNID_IMOB.Trim & "|")
                    linha.Append(_moEPCD.F200.IDENT_EMP.Trim & "|")
                    linha.Append(_moEPCD.F200.DESC_UNID_IMOB.Trim & "|")
                    linha.Append(_moEPCD.F200.NUM_CONT.Trim & "|")
                    linha.Append(_moEPCD.F200.CPF_CNPJ_ADQU.Trim & "|")
                    linha.Append(_moEPCD.F200.DT_OPER.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_TOT_VEND.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_REC_ACUM.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_TOT_REC.Trim & "|")
                    linha.Append(_moEPCD.F200.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_BC_PIS.Trim & "|")
                    linha.Append(_moEPCD.F200.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_PIS.Trim & "|")
                    linha.Append(_moEPCD.F200.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_BC_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F200.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F200.VL_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F200.PERC_REC_RECEB.Trim & "|")
                    linha.Append(_moEPCD.F200.IND_NAT_EMP.Trim & "|")
                    linha.Append(_moEPCD.F200.INF_COMP.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F200.REG)
                End If
                ' F205 writes 17 fields after REG, with the PIS amounts before the COFINS amounts.
                If _moEPCD.F205 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F205.REG.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CUS_INC_ACUM_ANT.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CUS_INC_PER_ESC.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CUS_INC_ACUM.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_EXC_BC_CUS_INC_ACUM.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_BC_CUS_INC.Trim & "|")
                    linha.Append(_moEPCD.F205.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.F205.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_PIS_ACUM.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_PIS_DESC_ANT.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_PIS_DESC.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_PIS_DESC_FUT.Trim & "|")
                    linha.Append(_moEPCD.F205.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F205.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_COFINS_ACUM.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_COFINS_DESC_ANT.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_COFINS_DESC.Trim & "|")
                    linha.Append(_moEPCD.F205.VL_CRED_COFINS_DESC_FUT.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F205.REG)
                End If
                ' F210 writes ten fields after REG, ending with VL_CRED_COFINS_UTIL.
                If _moEPCD.F210 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F210.REG.Trim & "|")
                    linha.Append(_moEPCD.F210.VL_CUS_ORC.Trim & "|")
                    linha.Append(_moEPCD.F210.VL_EXC.Trim & "|")
                    linha.Append(_moEPCD.F210.VL_CUS_ORC_AJU.Trim & "|")
                    linha.Append(_moEPCD.F210.VL_BC_CRED.Trim & "|")
                    linha.Append(_moEPCD.F210.CST_PIS.Trim & "|")
                    linha.Append(_moEPCD.F210.ALIQ_PIS.Trim & "|")
                    linha.Append(_moEPCD.F210.VL_CRED_PIS_UTIL.Trim & "|")
                    linha.Append(_moEPCD.F210.CST_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F210.ALIQ_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F210.VL_CRED_COFINS_UTIL.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F210.REG)
                End If
                ' F211 has the NUM_PROC, IND_PROC shape.
                If _moEPCD.F211 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F211.REG.Trim & "|")
                    linha.Append(_moEPCD.F211.NUM_PROC.Trim & "|")
                    linha.Append(_moEPCD.F211.IND_PROC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F211.REG)
                End If
                ' F600 writes ten fields after REG, from IND_NAT_RET to IND_DEC.
                If _moEPCD.F600 IsNot Nothing Then
                    linha.Append("|" & _moEPCD.F600.REG.Trim & "|")
                    linha.Append(_moEPCD.F600.IND_NAT_RET.Trim & "|")
                    linha.Append(_moEPCD.F600.DT_RET.Trim & "|")
                    linha.Append(_moEPCD.F600.VL_BC_RET.Trim & "|")
                    linha.Append(_moEPCD.F600.VL_RET.Trim & "|")
                    linha.Append(_moEPCD.F600.COD_REC.Trim & "|")
                    linha.Append(_moEPCD.F600.IND_NAT_REC.Trim & "|")
                    linha.Append(_moEPCD.F600.CNPJ.Trim & "|")
                    linha.Append(_moEPCD.F600.VL_RET_PIS.Trim & "|")
                    linha.Append(_moEPCD.F600.VL_RET_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F600.IND_DEC.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F600.REG)
                End If
                ' F700 writes seven fields after REG, from IND_ORI_DED to INF_COMP.
                If _moEPCD.F700 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.F700.REG.Trim & "|")
                    linha.Append(_moEPCD.F700.IND_ORI_DED.Trim & "|")
                    linha.Append(_moEPCD.F700.IND_NAT_DED.Trim & "|")
                    linha.Append(_moEPCD.F700.VL_DED_PIS.Trim & "|")
                    linha.Append(_moEPCD.F700.VL_DED_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F700.VL_BC_OPER.Trim & "|")
                    linha.Append(_moEPCD.F700.CNPJ.Trim & "|")
                    linha.Append(_moEPCD.F700.INF_COMP.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F700.REG)

                End If
                ' F800 writes eight fields after REG, ending with PER_CRED_CIS. It is the last F
                ' line repeated under each F010.
                If _moEPCD.F800 IsNot Nothing Then

                    linha.Append("|" & _moEPCD.F800.REG.Trim & "|")
                    linha.Append(_moEPCD.F800.IND_NAT_EVEN.Trim & "|")
                    linha.Append(_moEPCD.F800.DT_EVEN.Trim & "|")
                    linha.Append(_moEPCD.F800.CNPJ_SUCED.Trim & "|")
                    linha.Append(_moEPCD.F800.PA_CONT_CRED.Trim & "|")
                    linha.Append(_moEPCD.F800.COD_CRED.Trim & "|")
                    linha.Append(_moEPCD.F800.VL_CRED_PIS.Trim & "|")
                    linha.Append(_moEPCD.F800.VL_CRED_COFINS.Trim & "|")
                    linha.Append(_moEPCD.F800.PER_CRED_CIS.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(linha)
                    linha.Remove(0, linha.Length)
                    ContadorRegistroF += 1
                    SomaRegistro9900(_moEPCD.F800.REG)
                End If
            Next
        End If
        If _moEPCD.F990 IsNot Nothing Then
            ' Adds one for the F990 line itself before the total is printed.
            ContadorRegistroF += 1
            linha.Append("|" & _moEPCD.F990.REG.Trim & "|")
            linha.Append(ContadorRegistroF.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' An F990 row found here keeps its count. D990 would add one in the same case.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.F990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.F990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            End If
        End If
        'bloco M

        If _moEPCD.M001 IsNot Nothing Then
            ' Block M starts here. ContadorRegistroM counts its lines, and M990 prints that total.
            linha.Append("|" & _moEPCD.M001.REG.Trim & "|")
            linha.Append(_moEPCD.M001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The M001 row is created once and not raised later.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.M001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.M001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            End If
            ContadorRegistroM += 1
        End If
        ' M100 must be non-null. Each M100 writes fourteen fields after REG, from COD_CRED to
        ' SLD_CRED.
        For Each RegM100 As RegM100 In _moEPCD.M100
            linha.Append("|" & RegM100.REG.Trim & "|")
            linha.Append(RegM100.COD_CRED.Trim & "|")
            linha.Append(RegM100.IND_CRED_ORI.Trim & "|")
            linha.Append(RegM100.VL_BC_PIS.Trim & "|")
            linha.Append(RegM100.ALIQ_PIS.Trim & "|")
            linha.Append(RegM100.QUANT_BC_PIS.Trim & "|")
            linha.Append(RegM100.ALIQ_PIS_QUANT.Trim & "|")
            linha.Append(RegM100.VL_CRED.Trim & "|")
            linha.Append(RegM100.VL_AJUS_ACRES.Trim & "|")
            linha.Append(RegM100.VL_AJUS_REDUC.Trim & "|")
            linha.Append(RegM100.VL_CRED_DIF.Trim & "|")
            linha.Append(RegM100.VL_CRED_DISP.Trim & "|")
            linha.Append(RegM100.IND_DESC_CRED.Trim & "|")
            linha.Append(RegM100.VL_CRED_DESC.Trim & "|")
            linha.Append(RegM100.SLD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The M100 row follows add-or-raise, one for each M100 line.
            VrRows = RsTemp.Select("REG_BLC ='" & RegM100.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = RegM100.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(LinDados)
            Else

                VrRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            ' M105 lines are this M100's own children.
            For Each RegM105 As RegM105 In RegM100.M105
                ' M105 writes nine fields after REG, from NAT_BC_CRED to DESC_CRED.
                linha.Append("|" & RegM105.REG.Trim & "|")
                linha.Append(RegM105.NAT_BC_CRED.Trim & "|")
                linha.Append(RegM105.CST_PIS.Trim & "|")
                linha.Append(RegM105.VL_BC_PIS_TOT.Trim & "|")
                linha.Append(RegM105.VL_BC_PIS_CUM.Trim & "|")
                linha.Append(RegM105.VL_BC_PIS_NC.Trim & "|")
                linha.Append(RegM105.VL_BC_PIS.Trim & "|")
                linha.Append(RegM105.QUANT_BC_PIS_TOT.Trim & "|")
                linha.Append(RegM105.QUANT_BC_PIS.Trim & "|")
                linha.Append(RegM105.DESC_CRED.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                VrRows = RsTemp.Select("REG_BLC ='" & RegM105.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM105.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else

                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1

            Next

            ' M110 is enumerated from _moEPCD, not from RegM100, so every M100 is followed by
            ' all M110 lines.
            For Each RegM110 As RegM110 In _moEPCD.M110
                ' M110 writes six fields after REG, from IND_AJ to DT_REF.
                linha.Append("|" & RegM110.REG.Trim & "|")
                linha.Append(RegM110.IND_AJ.Trim & "|")
                linha.Append(RegM110.VL_AJ.Trim & "|")
                linha.Append(RegM110.COD_AJ.Trim & "|")
                linha.Append(RegM110.NUM_DOC.Trim & "|")
                linha.Append(RegM110.DESCR_AJ.Trim & "|")
                linha.Append(RegM110.DT_REF.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ' Because M110 repeats under every M100, its row reaches M110.Count times
                ' M100.Count in one call. Two M100 and three M110 give 6.
                VrRows = RsTemp.Select("REG_BLC ='" & RegM110.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM110.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else
                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1
            Next
        Next

        ' M200 must be non-null. Each writes twelve fields after REG, and its row is kept by
        ' SomaRegistro9900.
        For Each RegM200 As RegM200 In _moEPCD.M200
            linha.Append("|" & RegM200.REG.Trim & "|")
            linha.Append(RegM200.VL_TOT_CONT_NC_PER.Trim & "|")
            linha.Append(RegM200.VL_TOT_CRED_DESC.Trim & "|")
            linha.Append(RegM200.VL_TOT_CRED_DESC_ANT.Trim & "|")
            linha.Append(RegM200.VL_TOT_CONT_NC_DEV.Trim & "|")
            linha.Append(RegM200.VL_RET_NC.Trim & "|")
            linha.Append(RegM200.VL_OUT_DED_NC.Trim & "|")
            linha.Append(RegM200.VL_CONT_NC_REC.Trim & "|")
            linha.Append(RegM200.VL_TOT_CONT_CUM_PER.Trim & "|")
            linha.Append(RegM200.VL_RET_CUM.Trim & "|")
            linha.Append(RegM200.VL_OUT_DED_CUM.Trim & "|")
            linha.Append(RegM200.VL_CONT_CUM_REC.Trim & "|")
            linha.Append(RegM200.VL_TOT_CONT_REC.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistroM += 1
            ' The line is counted, and then the M200 row raised or created, before any M210 child
            ' is written.
            SomaRegistro9900(RegM200.REG)
            ' M210 lines are this M200's own children and are counted in the M210 row.
            For Each RegM210 As RegM210 In RegM200.M210
                ' M210 writes eleven fields after REG, from COD_CONT to VL_CONT_PER.
                linha.Append("|" & RegM210.REG.Trim & "|")
                linha.Append(RegM210.COD_CONT.Trim & "|")
                linha.Append(RegM210.VL_REC_BRT.Trim & "|")
                linha.Append(RegM210.VL_BC_CONT.Trim & "|")
                linha.Append(RegM210.ALIQ_PIS.Trim & "|")
                linha.Append(RegM210.QUANT_BC_PIS.Trim & "|")
                linha.Append(RegM210.ALIQ_PIS_QUANT.Trim & "|")
                linha.Append(RegM210.VL_CONT_APUR.Trim & "|")
                linha.Append(RegM210.VL_AJUS_ACRES.Trim & "|")
                linha.Append(RegM210.VL_CONT_DIFER.Trim & "|")
                linha.Append(RegM210.VL_CONT_DIFER_ANT.Trim & "|")
                linha.Append(RegM210.VL_CONT_PER.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                VrRows = RsTemp.Select("REG_BLC ='" & RegM210.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM210.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else

                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1

            Next
        Next

        ' M211 to M350 are single members written once per call after all M200 trees, each counted
        ' by SomaRegistro9900.
        If _moEPCD.M211 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M211.REG.Trim & "|")
            linha.Append(_moEPCD.M211.IND_TIP_COOP.Trim & "|")
            linha.Append(_moEPCD.M211.VL_BC_CONT_ANT_EXC_COOP.Trim & "|")
            linha.Append(_moEPCD.M211.VL_EXC_COOP_GER.Trim & "|")
            linha.Append(_moEPCD.M211.VL_EXC_ESP_COOP.Trim & "|")
            linha.Append(_moEPCD.M211.VL_BC_CONT.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M211.REG)
        End If
        ' M220 writes six fields after REG, from IND_AJ to DT_REF, the same shape as M110.
        If _moEPCD.M220 IsNot Nothing Then

            linha.Append("|" & _moEPCD.M220.REG.Trim & "|")
            linha.Append(_moEPCD.M220.IND_AJ.Trim & "|")
            linha.Append(_moEPCD.M220.VL_AJ.Trim & "|")
            linha.Append(_moEPCD.M220.COD_AJ.Trim & "|")
            linha.Append(_moEPCD.M220.NUM_DOC.Trim & "|")
            linha.Append(_moEPCD.M220.DESCR_AJ.Trim & "|")
            linha.Append(_moEPCD.M220.DT_REF.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M220.REG)

        End If
        ' M230 writes six fields after REG, from CNPJ to COD_CRED.
        If _moEPCD.M230 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M230.REG.Trim & "|")
            linha.Append(_moEPCD.M230.CNPJ.Trim & "|")
            linha.Append(_moEPCD.M230.VL_VEND.Trim & "|")
            linha.Append(_moEPCD.M230.VL_NAO_RECEB.Trim & "|")
            linha.Append(_moEPCD.M230.VL_CONT_DIF.Trim & "|")
            linha.Append(_moEPCD.M230.VL_CRED_DIF.Trim & "|")
            linha.Append(_moEPCD.M230.COD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M230.REG)

        End If
        ' M300 writes seven fields after REG, ending with DT_RECEB.
        If _moEPCD.M300 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M300.REG.Trim & "|")
            linha.Append(_moEPCD.M300.COD_CONT.Trim & "|")
            linha.Append(_moEPCD.M300.VL_CONT_APUR_DIFER.Trim & "|")
            linha.Append(_moEPCD.M300.NAT_CRED_DESC.Trim & "|")
            linha.Append(_moEPCD.M300.VL_CRED_DESC_DIFER.Trim & "|")
            linha.Append(_moEPCD.M300.VL_CONT_DIFER_ANT.Trim & "|")
            linha.Append(_moEPCD.M300.PER_APUR.Trim & "|")
            linha.Append(_moEPCD.M300.DT_RECEB.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M300.REG)
        End If
        ' M350 writes five fields after REG, ending with VL_TOT_CONT_FOL.
        If _moEPCD.M350 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M350.REG.Trim & "|")
            linha.Append(_moEPCD.M350.VL_TOT_FOL.Trim & "|")
            linha.Append(_moEPCD.M350.VL_EXC_BC.Trim & "|")
            linha.Append(_moEPCD.M350.VL_TOT_BC.Trim & "|")
            linha.Append(_moEPCD.M350.ALIQ_PIS_FOL.Trim & "|")
            linha.Append(_moEPCD.M350.VL_TOT_CONT_FOL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M350.REG)

        End If
        ' M400 must be non-null. Each writes CST_PIS, VL_TOT_REC, COD_CTA and DESC_COMPL after
        ' REG.
        For Each RegM400 As RegM400 In _moEPCD.M400
            linha.Append("|" & RegM400.REG.Trim & "|")
            linha.Append(RegM400.CST_PIS.Trim & "|")
            linha.Append(RegM400.VL_TOT_REC.Trim & "|")
            linha.Append(RegM400.COD_CTA.Trim & "|")
            linha.Append(RegM400.DESC_COMPL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' The M400 row follows add-or-raise, one for each M400 written.
            VrRows = RsTemp.Select("REG_BLC ='" & RegM400.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = RegM400.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(LinDados)

            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1

            ' M410 lines belong to this M400 and write four fields after REG.
            For Each RegM410 As RegM410 In RegM400.M410
                linha.Append("|" & RegM410.REG.Trim & "|")
                linha.Append(RegM410.NAT_REC.Trim & "|")
                linha.Append(RegM410.VL_REC.Trim & "|")
                linha.Append(RegM410.COD_CTA.Trim & "|")
                linha.Append(RegM410.DESC_COMPL.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                VrRows = RsTemp.Select("REG_BLC ='" & RegM410.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM410.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else
                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1

            Next
        Next
        ' M500 must be non-null. Each writes fourteen fields after REG, the COFINS counterpart of
        ' M100.
        For Each RegM500 As RegM500 In _moEPCD.M500
            linha.Append("|" & RegM500.REG.Trim & "|")
            linha.Append(RegM500.COD_CRED.Trim & "|")
            linha.Append(RegM500.IND_CRED_ORI.Trim & "|")
            linha.Append(RegM500.VL_BC_COFINS.Trim & "|")
            linha.Append(RegM500.ALIQ_COFINS.Trim & "|")
            linha.Append(RegM500.QUANT_BC_COFINS.Trim & "|")
            linha.Append(RegM500.ALIQ_COFINS_QUANT.Trim & "|")
            linha.Append(RegM500.VL_CRED.Trim & "|")
            linha.Append(RegM500.VL_AJUS_ACRES.Trim & "|")
            linha.Append(RegM500.VL_AJUS_REDUC.Trim & "|")
            linha.Append(RegM500.VL_CRED_DIFER.Trim & "|")
            linha.Append(RegM500.VL_CRED_DISP.Trim & "|")
            linha.Append(RegM500.IND_DESC_CRED.Trim & "|")
            linha.Append(RegM500.VL_CRED_DESC.Trim & "|")
            linha.Append(RegM500.SLD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            VrRows = RsTemp.Select("REG_BLC ='" & RegM500.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = RegM500.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(LinDados)
            Else

                VrRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            ' M505 lines are this M500's own children.
            For Each RegM505 As RegM505 In RegM500.M505
                ' M505 writes nine fields after REG, from NAT_BC_CRED to DESC_CRED.
                linha.Append("|" & RegM505.REG.Trim & "|")
                linha.Append(RegM505.NAT_BC_CRED.Trim & "|")
                linha.Append(RegM505.CST_COFINS.Trim & "|")
                linha.Append(RegM505.VL_BC_COFINS_TOT.Trim & "|")
                linha.Append(RegM505.VL_BC_COFINS_CUM.Trim & "|")
                linha.Append(RegM505.VL_BC_COFINS_NC.Trim & "|")
                linha.Append(RegM505.VL_BC_COFINS.Trim & "|")
                linha.Append(RegM505.QUANT_BC_COFINS_TOT.Trim & "|")
                linha.Append(RegM505.QUANT_BC_COFINS.Trim & "|")
                linha.Append(RegM505.DESC_CRED.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                VrRows = RsTemp.Select("REG_BLC ='" & RegM505.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM505.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else

                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1
            Next

            ' M510 comes from _moEPCD, so every M500 repeats all M510 lines.
            For Each RegM510 As RegM510 In _moEPCD.M510
                linha.Append("|" & RegM510.REG.Trim & "|")
                linha.Append(RegM510.IND_AJ.Trim & "|")
                linha.Append(RegM510.VL_AJ.Trim & "|")
                linha.Append(RegM510.COD_AJ.Trim & "|")
                linha.Append(RegM510.NUM_DOC.Trim & "|")
                linha.Append(RegM510.DESCR_AJ.Trim & "|")
                linha.Append(RegM510.DT_REF.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ' As with M110, the M510 row reaches M510.Count times M500.Count in one call.
                VrRows = RsTemp.Select("REG_BLC ='" & RegM510.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM510.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)
                Else
                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1
            Next
        Next
        ' M610 to M700 are single members written once per call after all M500 trees. M610 writes
        ' twelve fields after REG.
        If _moEPCD.M610 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M610.REG.Trim & "|")
            linha.Append(_moEPCD.M610.COD_CONT.Trim & "|")
            linha.Append(_moEPCD.M610.VL_REC_BRT.Trim & "|")
            linha.Append(_moEPCD.M610.VL_BC_CONT.Trim & "|")
            linha.Append(_moEPCD.M610.ALIQ_COFINS.Trim & "|")
            linha.Append(_moEPCD.M610.QUANT_BC_COFINS.Trim & "|")
            linha.Append(_moEPCD.M610.ALIQ_COFINS_QUANT.Trim & "|")
            linha.Append(_moEPCD.M610.VL_CONT_APUR.Trim & "|")
            linha.Append(_moEPCD.M610.VL_AJUS_ACRES.Trim & "|")
            linha.Append(_moEPCD.M610.VL_AJUS_REDUC.Trim & "|")
            linha.Append(_moEPCD.M610.VL_CONT_DIFER.Trim & "|")
            linha.Append(_moEPCD.M610.VL_CONT_DIFER_ANT.Trim & "|")
            linha.Append(_moEPCD.M610.VL_CONT_PER.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M610.REG)
        End If
        ' M611 writes five fields after REG, the same shape as M211.
        If _moEPCD.M611 IsNot Nothing Then

            linha.Append("|" & _moEPCD.M611.REG.Trim & "|")
            linha.Append(_moEPCD.M611.IND_TIP_COOP.Trim & "|")
            linha.Append(_moEPCD.M611.VL_BC_CONT_ANT_EXC_COOP.Trim & "|")
            linha.Append(_moEPCD.M611.VL_EXC_COOP_GER.Trim & "|")
            linha.Append(_moEPCD.M611.VL_EXC_ESP_COOP.Trim & "|")
            linha.Append(_moEPCD.M611.VL_BC_CONT.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M611.REG)
        End If
        ' M620 writes six fields after REG, the same shape as M220.
        If _moEPCD.M620 IsNot Nothing Then

            linha.Append("|" & _moEPCD.M620.REG.Trim & "|")
            linha.Append(_moEPCD.M620.IND_AJ.Trim & "|")
            linha.Append(_moEPCD.M620.VL_AJ.Trim & "|")
            linha.Append(_moEPCD.M620.COD_AJ.Trim & "|")
            linha.Append(_moEPCD.M620.NUM_DOC.Trim & "|")
            linha.Append(_moEPCD.M620.DESCR_AJ.Trim & "|")
            linha.Append(_moEPCD.M620.DT_REF.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M620.REG)

        End If
        ' M630 writes six fields after REG, the same shape as M230.
        If _moEPCD.M630 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M630.REG.Trim & "|")
            linha.Append(_moEPCD.M630.CNPJ.Trim & "|")
            linha.Append(_moEPCD.M630.VL_VEND.Trim & "|")
            linha.Append(_moEPCD.M630.VL_NAO_RECEB.Trim & "|")
            linha.Append(_moEPCD.M630.VL_CONT_DIF.Trim & "|")
            linha.Append(_moEPCD.M630.VL_CRED_DIF.Trim & "|")
            linha.Append(_moEPCD.M630.COD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M630.REG)
        End If
        ' M700 writes seven fields after REG, the same shape as M300.
        If _moEPCD.M700 IsNot Nothing Then
            linha.Append("|" & _moEPCD.M700.REG.Trim & "|")
            linha.Append(_moEPCD.M700.COD_CONT.Trim & "|")
            linha.Append(_moEPCD.M700.VL_CONT_APUR_DIFER.Trim & "|")
            linha.Append(_moEPCD.M700.NAT_CRED_DESC.Trim & "|")
            linha.Append(_moEPCD.M700.VL_CRED_DESC_DIFER.Trim & "|")
            linha.Append(_moEPCD.M700.VL_CONT_DIFER_ANT.Trim & "|")
            linha.Append(_moEPCD.M700.PER_APUR.Trim & "|")
            linha.Append(_moEPCD.M700.DT_RECEB.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M700.REG)

        End If

        ' M800 must be non-null. Each writes four fields after REG, the COFINS counterpart of
        ' M400.
        For Each RegM800 As RegM800 In _moEPCD.M800
            linha.Append("|" & RegM800.REG.Trim & "|")
            linha.Append(RegM800.CST_COFINS.Trim & "|")
            linha.Append(RegM800.VL_TOT_REC.Trim & "|")
            linha.Append(RegM800.COD_CTA.Trim & "|")
            linha.Append(RegM800.DESC_COMPL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            VrRows = RsTemp.Select("REG_BLC ='" & RegM800.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = RegM800.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(LinDados)

            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            ' M810 lines belong to this M800, with four fields after REG each.
            For Each RegM810 As RegM810 In RegM800.M810
                linha.Append("|" & RegM810.REG.Trim & "|")
                linha.Append(RegM810.NAT_REC.Trim & "|")
                linha.Append(RegM810.VL_REC.Trim & "|")
                linha.Append(RegM810.COD_CTA.Trim & "|")
                linha.Append(RegM810.DESC_COMPL.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                VrRows = RsTemp.Select("REG_BLC ='" & RegM810.REG.Trim & "'")
                If VrRows.Length = 0 Then
                    LinDados = RsTemp.NewRow
                    LinDados.Item("Reg") = "9900"
                    LinDados.Item("REG_BLC") = RegM810.REG.Trim
                    LinDados.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(LinDados)

                Else
                    VrRows(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1
            Next
        Next
        If _moEPCD.M990 IsNot Nothing Then
            ' Adds one for the M990 line itself.
            ContadorRegistroM += 1
            linha.Append("|" & _moEPCD.M990.REG.Trim & "|")
            linha.Append(ContadorRegistroM.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' An M990 row found here keeps its count, as F990 does.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.M990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.M990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            End If
        End If
        'Bloco 1
        If _moEPCD.R1001 IsNot Nothing Then
            ' Block 1 starts here. ContadorRegistro1 counts its lines, and 1990 prints that total.
            linha.Append("|" & _moEPCD.R1001.REG.Trim & "|")
            linha.Append(_moEPCD.R1001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' The 1001 row is created once and not raised, as in GerarArquivoTexto_Bloco_1.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R1001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.R1001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(LinDados)
            End If
            ContadorRegistro1 += 1
        End If
        ' R1010 is checked for Nothing before it is enumerated. Nothing or an empty collection
        ' writes no 1010 lines.
        If IsNothing(_moEPCD.R1010) = False Then
            For Each RegR1010 As Reg1010 In _moEPCD.R1010
                ' 1010 writes six fields after REG, from NUM_PROC to DT_SENT_JUD.
                linha.Append("|" & RegR1010.REG.Trim & "|")
                linha.Append(RegR1010.NUM_PROC.Trim & "|")
                linha.Append(RegR1010.ID_SEC_JUD.Trim & "|")
                linha.Append(RegR1010.ID_VARA.Trim & "|")
                linha.Append(RegR1010.IND_NAT_ACAO.Trim & "|")
                linha.Append(RegR1010.DESC_DEC_JUD.Trim & "|")
                linha.Append(RegR1010.DT_SENT_JUD.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ContadorRegistro1 += 1
                SomaRegistro9900(RegR1010.REG)

            Next
        End If
        ' 1020 writes NUM_PROC, IND_NAT_ACAO and DT_DEC_ADM after REG.
        If _moEPCD.R1020 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1020.REG.Trim & "|")
            linha.Append(_moEPCD.R1020.NUM_PROC.Trim & "|")
            linha.Append(_moEPCD.R1020.IND_NAT_ACAO.Trim & "|")
            linha.Append(_moEPCD.R1020.DT_DEC_ADM.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1020.REG)
        End If
        ' This method writes no 1100 or 1500 lines; those record types are written by
        ' GerarArquivoTexto_Bloco_1. 1101 writes 21 fields after REG, ending with CNPJ.
        If _moEPCD.R1101 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1101.REG.Trim & "|")
            linha.Append(_moEPCD.R1101.COD_PART.Trim & "|")
            linha.Append(_moEPCD.R1101.COD_ITEM.Trim & "|")
            linha.Append(_moEPCD.R1101.COD_MOD.Trim & "|")
            linha.Append(_moEPCD.R1101.SER.Trim & "|")
            linha.Append(_moEPCD.R1101.SUB_SER.Trim & "|")
            linha.Append(_moEPCD.R1101.NUM_DOC.Trim & "|")
            linha.Append(_moEPCD.R1101.DT_OPER.Trim & "|")
            linha.Append(_moEPCD.R1101.CHV_NFE.Trim & "|")
            linha.Append(_moEPCD.R1101.VL_OPER.Trim & "|")
            linha.Append(_moEPCD.R1101.CFOP.Trim & "|")
            linha.Append(_moEPCD.R1101.NAT_BC_CRED.Trim & "|")
            linha.Append(_moEPCD.R1101.IND_ORIG_CRED.Trim & "|")
            linha.Append(_moEPCD.R1101.CST_PIS.Trim & "|")
            linha.Append(_moEPCD.R1101.VL_BC_PIS.Trim & "|")
            linha.Append(_moEPCD.R1101.ALIQ_PIS.Trim & "|")
            linha.Append(_moEPCD.R1101.VL_PIS.Trim & "|")
            linha.Append(_moEPCD.R1101.COD_CTA.Trim & "|")
            linha.Append(_moEPCD.R1101.COD_CCUS.Trim & "|")
            linha.Append(_moEPCD.R1101.DESC_COMPL.Trim & "|")
            linha.Append(_moEPCD.R1101.PER_ESCRIT.Trim & "|")
            linha.Append(_moEPCD.R1101.CNPJ.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1101.REG)
        End If
        ' 1102 writes three PIS credit amounts after REG.
        If _moEPCD.R1102 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1102.REG.Trim & "|")
            linha.Append(_moEPCD.R1102.VL_CRED_PIS_TRIB_MI.Trim & "|")
            linha.Append(_moEPCD.R1102.VL_CRED_PIS_NT_MI.Trim & "|")
            linha.Append(_moEPCD.R1102.VL_CRED_PIS_EXP.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1102.REG)
        End If
        ' 1200 writes ten fields after REG, from PER_APUR_ANT to DT_RECOL.
        If _moEPCD.R1200 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1200.REG.Trim & "|")
            linha.Append(_moEPCD.R1200.PER_APUR_ANT.Trim & "|")
            linha.Append(_moEPCD.R1200.NAT_CONT_REC.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_CONT_APUR.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_CRED_PIS_DESC.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_CONT_DEV.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_OUT_DED.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_CONT_EXT.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_MUL.Trim & "|")
            linha.Append(_moEPCD.R1200.VL_JUR.Trim & "|")
            linha.Append(_moEPCD.R1200.DT_RECOL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1200.REG)

        End If
        ' 1210 writes ten fields after REG, from CNPJ to DESC_COMPL.
        If _moEPCD.R1210 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1210.REG.Trim & "|")
            linha.Append(_moEPCD.R1210.CNPJ.Trim & "|")
            linha.Append(_moEPCD.R1210.CST_PIS.Trim & "|")
            linha.Append(_moEPCD.R1210.COD_PART.Trim & "|")
            linha.Append(_moEPCD.R1210.DT_OPER.Trim & "|")
            linha.Append(_moEPCD.R1210.VL_OPER.Trim & "|")
            linha.Append(_moEPCD.R1210.VL_BC_PIS.Trim & "|")
            linha.Append(_moEPCD.R1210.ALIQ_PIS.Trim & "|")
            linha.Append(_moEPCD.R1210.VL_PIS.Trim & "|")
            linha.Append(_moEPCD.R1210.COD_CTA.Trim & "|")
            linha.Append(_moEPCD.R1210.DESC_COMPL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1210.REG)

        End If
        ' 1220 writes PER_APU_CRED, ORIG_CRED, COD_CRED and VL_CRED after REG.
        If _moEPCD.R1220 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1220.REG.Trim & "|")
            linha.Append(_moEPCD.R1220.PER_APU_CRED.Trim & "|")
            linha.Append(_moEPCD.R1220.ORIG_CRED.Trim & "|")
            linha.Append(_moEPCD.R1220.COD_CRED.Trim & "|")
            linha.Append(_moEPCD.R1220.VL_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1220.REG)

        End If
        ' 1300 writes seven fields after REG, ending with SLD_RET.
        If _moEPCD.R1300 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1300.REG.Trim & "|")
            linha.Append(_moEPCD.R1300.IND_NAT_RET.Trim & "|")
            linha.Append(_moEPCD.R1300.PR_REC_RET.Trim & "|")
            linha.Append(_moEPCD.R1300.VL_RET_APU.Trim & "|")
            linha.Append(_moEPCD.R1300.VL_RET_DED.Trim & "|")
            linha.Append(_moEPCD.R1300.VL_RET_PER.Trim & "|")
            linha.Append(_moEPCD.R1300.VL_RET_DCOMP.Trim & "|")
            linha.Append(_moEPCD.R1300.SLD_RET.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1300.REG)
        End If
        ' 1501 is the COFINS counterpart of 1101, with 21 fields after REG.
        If _moEPCD.R1501 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1501.REG.Trim & "|")
            linha.Append(_moEPCD.R1501.COD_PART.Trim & "|")
            linha.Append(_moEPCD.R1501.COD_ITEM.Trim & "|")
            linha.Append(_moEPCD.R1501.COD_MOD.Trim & "|")
            linha.Append(_moEPCD.R1501.SER.Trim & "|")
            linha.Append(_moEPCD.R1501.SUB_SER.Trim & "|")
            linha.Append(_moEPCD.R1501.NUM_DOC.Trim & "|")
            linha.Append(_moEPCD.R1501.DT_OPER.Trim & "|")
            linha.Append(_moEPCD.R1501.CHV_NFE.Trim & "|")
            linha.Append(_moEPCD.R1501.VL_OPER.Trim & "|")
            linha.Append(_moEPCD.R1501.CFOP.Trim & "|")
            linha.Append(_moEPCD.R1501.NAT_BC_CRED.Trim & "|")
            linha.Append(_moEPCD.R1501.IND_ORIG_CRED.Trim & "|")
            linha.Append(_moEPCD.R1501.CST_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1501.VL_BC_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1501.ALIQ_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1501.VL_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1501.COD_CTA.Trim & "|")
            linha.Append(_moEPCD.R1501.COD_CCUS.Trim & "|")
            linha.Append(_moEPCD.R1501.DESC_COMPL.Trim & "|")
            linha.Append(_moEPCD.R1501.PER_ESCRIT.Trim & "|")
            linha.Append(_moEPCD.R1501.CNPJ.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1501.REG)

        End If
        ' 1502 writes three COFINS credit amounts after REG.
        If _moEPCD.R1502 IsNot Nothing Then

            linha.Append("|" & _moEPCD.R1502.REG.Trim & "|")
            linha.Append(_moEPCD.R1502.VL_CRED_COFINS_TRIB_MI.Trim & "|")
            linha.Append(_moEPCD.R1502.VL_CRED_COFINS_NT_MI.Trim & "|")
            linha.Append(_moEPCD.R1502.VL_CRED_COFINS_EXP.Trim & "|" & Environment.NewLine)
            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1502.REG)
        End If

        ' 1600 writes ten fields after REG, the COFINS counterpart of 1200.
        If _moEPCD.R1600 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1600.REG.Trim & "|")
            linha.Append(_moEPCD.R1600.PER_APUR_ANT.Trim & "|")
            linha.Append(_moEPCD.R1600.NAT_CONT_REC.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_CONT_APUR.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_CRED_COFINS_DESC.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_CONT_DEV.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_OUT_DED.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_CONT_EXT.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_MUL.Trim & "|")
            linha.Append(_moEPCD.R1600.VL_JUR.Trim & "|")
            linha.Append(_moEPCD.R1600.DT_RECOL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1600.REG)

        End If
        ' 1610 writes ten fields after REG, the COFINS counterpart of 1210.
        If _moEPCD.R1610 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1610.REG.Trim & "|")
            linha.Append(_moEPCD.R1610.CNPJ.Trim & "|")
            linha.Append(_moEPCD.R1610.CST_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1610.COD_PART.Trim & "|")
            linha.Append(_moEPCD.R1610.DT_OPER.Trim & "|")
            linha.Append(_moEPCD.R1610.VL_OPER.Trim & "|")
            linha.Append(_moEPCD.R1610.VL_BC_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1610.ALIQ_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1610.VL_COFINS.Trim & "|")
            linha.Append(_moEPCD.R1610.COD_CTA.Trim & "|")
            linha.Append(_moEPCD.R1610.DESC_COMPL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1610.REG)
        End If
        ' 1620 writes four fields after REG, the same shape as 1220.
        If _moEPCD.R1620 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1620.REG.Trim & "|")
            linha.Append(_moEPCD.R1620.PER_APU_CRED.Trim & "|")
            linha.Append(_moEPCD.R1620.ORIG_CRED.Trim & "|")
            linha.Append(_moEPCD.R1620.COD_CRED.Trim & "|")
            linha.Append(_moEPCD.R1620.VL_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1620.REG)
        End If
        ' 1700 writes seven fields after REG, the same shape as 1300.
        If _moEPCD.R1700 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1700.REG.Trim & "|")
            linha.Append(_moEPCD.R1700.IND_NAT_RET.Trim & "|")
            linha.Append(_moEPCD.R1700.PR_REC_RET.Trim & "|")
            linha.Append(_moEPCD.R1700.VL_RET_APU.Trim & "|")
            linha.Append(_moEPCD.R1700.VL_RET_DED.Trim & "|")
            linha.Append(_moEPCD.R1700.VL_RET_PER.Trim & "|")
            linha.Append(_moEPCD.R1700.VL_RET_DCOMP.Trim & "|")
            linha.Append(_moEPCD.R1700.SLD_RET.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1700.REG)
        End If
        ' 1800 writes eight fields after REG, from INC_IMOB to COD_REC.
        If _moEPCD.R1800 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1800.REG.Trim & "|")
            linha.Append(_moEPCD.R1800.INC_IMOB.Trim & "|")
            linha.Append(_moEPCD.R1800.REC_RECEB_RET.Trim & "|")
            linha.Append(_moEPCD.R1800.REC_FIN_RET.Trim & "|")
            linha.Append(_moEPCD.R1800.BC_RET.Trim & "|")
            linha.Append(_moEPCD.R1800.ALIQ_RET.Trim & "|")
            linha.Append(_moEPCD.R1800.VL_REC_UNI.Trim & "|")
            linha.Append(_moEPCD.R1800.DT_REC_UNI.Trim & "|")
            linha.Append(_moEPCD.R1800.COD_REC.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1800.REG)

        End If
        ' 1809 has the NUM_PROC, IND_PROC shape and is the last detail line of block 1.
        If _moEPCD.R1809 IsNot Nothing Then
            linha.Append("|" & _moEPCD.R1809.REG.Trim & "|")
            linha.Append(_moEPCD.R1809.NUM_PROC.Trim & "|")
            linha.Append(_moEPCD.R1809.IND_PROC.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ContadorRegistro1 += 1
            SomaRegistro9900(_moEPCD.R1809.REG)
        End If
        If _moEPCD.R1990 IsNot Nothing Then
            ' Adds one for the 1990 line itself.
            ContadorRegistro1 += 1
            linha.Append("|" & _moEPCD.R1990.REG.Trim & "|")
            linha.Append(ContadorRegistro1.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            ' A 1990 row found here means an earlier call added one, and it is raised by one.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R1990.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.R1990.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
        End If
        ' 9001 is written and counted whether or not FinalArquivo asks for the summary below.
        If _moEPCD.R9001 IsNot Nothing Then
            ' 9001 opens block 9 with IND_MOV. ContadorRegistro9 starts counting here.
            linha.Append("|" & _moEPCD.R9001.REG.Trim & "|")
            linha.Append(_moEPCD.R9001.IND_MOV.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            ' ContadorRegistro9 carries 9001 lines from every call since the last Clear.
            ContadorRegistro9 += 1

            ' A 9001 row found again is raised by one, so two calls before Clear leave it at 2.
            VrRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R9001.REG.Trim & "'")
            If VrRows.Length = 0 Then
                LinDados = RsTemp.NewRow
                LinDados.Item("Reg") = "9900"
                LinDados.Item("REG_BLC") = _moEPCD.R9001.REG.Trim
                LinDados.Item("QTD_REG_BLC") = 1

                RsTemp.Rows.Add(LinDados)
            Else
                VrRows(0)("QTD_REG_BLC") += 1
            End If
        End If
        ' Only a nonzero FinalArquivo writes the 9900, 9990 and 9999 lines. With 0, RsTemp and
        ' the counters are left as they are.
        If FinalArquivo <> 0 Then
            ' The three rows below go after every row made so far in this call and in earlier
            ' calls since Clear. That makes 9900, 9990 and 9999 the last three 9900 lines.
            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = "9900"
            ' Counts the rows already in RsTemp plus the three added here for 9900, 9990 and
            ' 9999. With 20 rows, this row reads 23, which equals the number of 9900 lines the
            ' loop below writes. It must be computed before those three rows are added.
            LinDados.Item("QTD_REG_BLC") = RsTemp.Rows.Count + 3
            RsTemp.Rows.Add(LinDados)

            ' 9990 and 9999 each get a fixed count of 1 in the summary.
            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = "9990"
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)

            ' After this Add, RsTemp holds every row that the loop below writes, and the 9900
            ' row's count matches that number.
            LinDados = RsTemp.NewRow
            LinDados.Item("Reg") = "9900"
            LinDados.Item("REG_BLC") = "9999"
            LinDados.Item("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(LinDados)


            ' This is the last index for the inclusive For, so 23 rows loop from 0 to 22.
            Dim Totlinhas = RsTemp.Rows.Count - 1

            ' Rows are written in insertion order, that is, the order in which each register
            ' code first appeared above.
            For i As Integer = 0 To Totlinhas
                ' The column is read as "REG" but was filled as "Reg". DataRow lookup by name
                ' falls back to a case-insensitive match, so both refer to the same column.
                ' The Trim on the Object item is resolved late-bound.
                linha.Append("|" & RsTemp.Rows(i).Item("REG").Trim & "|")
                ' REG_BLC was declared with MaxLength 20 and Reg with MaxLength 4, which "9900"
                ' fills exactly.
                linha.Append(RsTemp.Rows(i).Item("REG_BLC").Trim & "|")
                ' QTD_REG_BLC is a Single joined with &, so a count of 12 prints as 12. For
                ' example, a C170 row prints as |9900|C170|12|.
                linha.Append(RsTemp.Rows(i).Item("QTD_REG_BLC") & "|" & Environment.NewLine)
                ' The same Flush, Write and Remove steps apply to each 9900 line.
                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
                ' Each 9900 line counts toward block 9.
                ContadorRegistro9 += 1

            Next
            If _moEPCD.R9990 IsNot Nothing Then
                ' Counted before printing, so the value below includes the 9990 line.
                ContadorRegistro9 += 1
                linha.Append("|" & _moEPCD.R9990.REG.Trim & "|")
                ' The counter now includes 9990 itself, and the +1 covers the 9999 line that
                ' follows. For example, 9001 plus 23 lines of 9900 is 24, 9990 makes 25, and
                ' the printed value is 26.
                linha.Append((ContadorRegistro9 + 1).ToString & "|" & Environment.NewLine)

                ' The 9990 line has been written; 9999 comes next if R9999 is set.
                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
            End If
            ' Counters are reset only by Clear, so calls made earlier with FinalArquivo = 0 add
            ' their lines to this total.
            If _moEPCD.R9999 IsNot Nothing Then
                ContadorRegistro9 += 1
                linha.Append("|" & _moEPCD.R9999.REG.Trim & "|")

                ' This is the line count of the whole file, summed over every block counter
                ' after 9999 has counted itself. For example, 0 = 15, C = 40, M = 10 and 9 =
                ' 26, with the rest at 0, gives |9999|91|.
                linha.Append((ContadorRegistro0 + ContadorRegistroA + ContadorRegistroC + ContadorRegistroD + ContadorRegistroF + ContadorRegistroM + ContadorRegistro1 + ContadorRegistro9).ToString & "|" & Environment.NewLine)
                ' Replace acts only on what linha holds now, which is this 9999 line. Lines
                ' already written keep any "##" they contain.
                linha.Replace("##", (ContadorRegistro0 + ContadorRegistroA + ContadorRegistroC + ContadorRegistroD + ContadorRegistroF + ContadorRegistroM + ContadorRegistro1 + ContadorRegistro9).ToString)

                ' After this write the file ends with the 9999 line.
                arquivo.Flush()
                arquivo.Write(linha)
                linha.Remove(0, linha.Length)
            End If
        End If
        ' RsTemp is disposed on every normal return, including when FinalArquivo is 0. An
        ' exception anywhere above skips this line and leaves the lines written so far in
        ' arquivo.
        RsTemp.Dispose()
    End Sub


End Class
