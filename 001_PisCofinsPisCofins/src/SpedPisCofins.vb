' Writes block 0 and block A of a pipe-delimited text file from an Escrituracao_PisCofins_Digital
' object, one line per record, to the shared writer Util.arquivo. For each record, the trimmed
' fields are appended to a StringBuilder, the line is written, and the builder is emptied for the
' next record. Alongside the text, each written record code is tallied in the shared DataTable
' RsTemp as a row tagged "9900" that holds REG_BLC and QTD_REG_BLC. Lines per block are counted in
' ContadorRegistro0 and ContadorRegistroA, and the closing 0990 or A990 line writes that count.
' Within each method the records are written in a fixed order, and the closing record comes last
' so that its count covers every line before it.
Imports PisCofins.PisCofins.Registros

' Alterado classe inteira para usar o StringBuilder e não ficar concatenando string 
Partial Public Class SpedPisCofins
    ' Proprieddes
    ' Contadores de Registros

    Sub GerarArquivoTexto_Bloco_0(ByVal _moEPCD As Escrituracao_PisCofins_Digital, Optional ByVal StrFilial As String = "", Optional ByVal FinalArquivo As Integer = 0, Optional ByVal QtdeFiliais_C As Integer = 0, Optional ByVal QtdeReg150 As Long = 0, Optional ByVal QtdeReg200 As Long = 0, Optional ByVal QtdeReg400 As Long = 0, Optional ByVal QtdeReg500 As Long = 0, Optional ByVal QtdeFiliais_A As Integer = 0)
        ' Block 0 records are written in this fixed order: 0000, 0001, 0100, 0110, 0140, 0150,
        ' 0190, 0200, 0400, 0450, 0500, 0900, 0990. The collections R0140, R0150, R0200, R0400 and
        ' R0500 must not be Nothing, because For Each and .Count on Nothing throw.
        Dim Row As DataRow
        Dim AuxRows() As DataRow
        ' One builder is reused for every line: each record is appended, written, then emptied
        ' with Remove(0, Length), so a line never carries text from the record before it.
        Dim StrBuilder As New Text.StringBuilder

        Dim Data_Fim As String

        Data_Fim = FRM_PISCOFINS.MSK_DT_FIM.Text

        ' This row is created before the R0000 check and filled only inside it. When R0000 is
        ' Nothing, the row is never added to RsTemp, and each later section creates its own row.
        Row = RsTemp.NewRow

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0000: ABERTURA DO ARQUIVO
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0000 IsNot Nothing Then
            ' Every record below uses this layout: a leading pipe, then each trimmed field
            ' followed by a pipe, then a newline. A 0001 record with REG "0001" and IND_MOV "0"
            ' becomes |0001|0| on its own line. Trim drops outer spaces, so " 12 " is written as
            ' 12, and a field that is Nothing throws here.
            StrBuilder.Append("|" & _moEPCD.R0000.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.COD_VER.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.TIPO_ESCRIT.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.IND_SIT_ESP.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.NUM_REC_ANTERIOR.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.DT_INI.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.DT_FIN.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.NOME.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.CNPJ.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.UF.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.COD_MUN.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.SUFRAMA.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.IND_NAT_PJ.Trim & "|")
            StrBuilder.Append(_moEPCD.R0000.IND_ATIV.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            ' The finished line goes to Util.arquivo, and the builder is cleared right after so
            ' the next record starts empty.
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length())
            ' This is the tally row for the record just written: Reg is the fixed tag "9900",
            ' REG_BLC is the record code and QTD_REG_BLC is its count. The code "0000" is written
            ' literally here, and the row is added with no lookup, so each call adds another such
            ' row.
            Row("Reg") = "9900"
            Row("REG_BLC") = "0000"
            Row("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(Row)
            ' ContadorRegistro0 counts the block 0 lines written. This method never sets it to
            ' zero, so it starts from whatever value it held on entry, and the 0990 line reports
            ' the resulting total.
            ContadorRegistro0 += 1
        End If
        ' ---------------------------------------------------------------------------
        ' REGISTRO 0001: ABERTURA DO BLOCO 0
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0001 IsNot Nothing Then
            StrBuilder.Append("|" & _moEPCD.R0001.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.R0001.IND_MOV.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length())
            ' Each tally needs a fresh DataRow, because adding a row that already belongs to
            ' RsTemp a second time throws.
            Row = RsTemp.NewRow
            Row("Reg") = "9900"
            Row("REG_BLC") = _moEPCD.R0001.REG.Trim
            Row("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(Row)
            ContadorRegistro0 += 1
        End If
        ' ---------------------------------------------------------------------------
        ' REGISTRO 0100: DADOS DO CONTABILISTA
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0100 IsNot Nothing Then
            StrBuilder.Append("|" & _moEPCD.R0100.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.NOME.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.CPF.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.CRC.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.CNPJ.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.CEP.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.ENDERECO.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.NUM.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.COMPL.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.BAIRRO.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.FONE.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.FAX.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.EMAIL.Trim & "|")
            StrBuilder.Append(_moEPCD.R0100.COD_MUN.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length())
            Row = RsTemp.NewRow
            Row("Reg") = "9900"
            Row("REG_BLC") = _moEPCD.R0100.REG.Trim
            Row("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(Row)
            ContadorRegistro0 += 1
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0110: REGIMES DE APURAÇÃO
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0110 IsNot Nothing Then
            If _moEPCD.R0110.COD_VERSAO = "003" Or "004" Then
                StrBuilder.Append("|" & _moEPCD.R0110.REG.Trim & "|")
                StrBuilder.Append(_moEPCD.R0110.COD_INC_TRIB.Trim & "|")
                StrBuilder.Append(_moEPCD.R0110.IND_APRO_CRED.Trim & "|")
                StrBuilder.Append(_moEPCD.R0110.COD_TIPO_CONT.Trim & "|")
                ' This branch adds a fifth field, IND_REG_CUM, after COD_TIPO_CONT. The Else
                ' branch ends the line after COD_TIPO_CONT, so a 0110 line has either four or five
                ' data fields after REG.
                StrBuilder.Append(_moEPCD.R0110.IND_REG_CUM.Trim() & "|" & Environment.NewLine)
                ' Gravar no arquivo texto
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length())
            Else
                StrBuilder.Append("|" & _moEPCD.R0110.REG.Trim & "|")
                StrBuilder.Append(_moEPCD.R0110.COD_INC_TRIB.Trim & "|")
                StrBuilder.Append(_moEPCD.R0110.IND_APRO_CRED.Trim & "|")
                StrBuilder.Append(_moEPCD.R0110.COD_TIPO_CONT.Trim & "|" & Environment.NewLine)
                ' Gravar no arquivo texto
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length)
            End If
            ' The tally row is added after either branch, so both line layouts are counted the
            ' same way, once and without a lookup.
            Row = RsTemp.NewRow
            Row("Reg") = "9900"
            Row("REG_BLC") = _moEPCD.R0110.REG.Trim
            Row("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(Row)
            ContadorRegistro0 += 1
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0140: TABELA DE CADASTRO DO ESTABELECIMENTO
        ' ---------------------------------------------------------------------------
        For Each Reg0140 As Registros.Reg0140 In _moEPCD.R0140
            ' One line is written per establishment in R0140. Each line raises ContadorRegistro0
            ' by one, whatever happens to the tally.
            StrBuilder.Append("|" & Reg0140.REG.Trim & "|")
            StrBuilder.Append(Reg0140.COD_EST.Trim & "|")
            StrBuilder.Append(Reg0140.NOME.Trim() & "|")
            StrBuilder.Append(Reg0140.CNPJ.Trim & "|")
            StrBuilder.Append(Reg0140.UF.Trim & "|")
            StrBuilder.Append(Reg0140.IE.Trim & "|")
            StrBuilder.Append(Reg0140.COD_MUN.Trim & "|")
            StrBuilder.Append(Reg0140.IM.Trim & "|")
            StrBuilder.Append(Reg0140.SUFRAMA.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' This looks up an existing tally for the code. Only the first pass through the loop
            ' adds one; later establishments find it and leave it unchanged. The stored count is
            ' QtdeFiliais_C from the caller, not the number of lines written: with three
            ' establishments here and QtdeFiliais_C = 5, the row holds 5.
            AuxRows = RsTemp.Select("REG_BLC ='" & Reg0140.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = Reg0140.REG.Trim
                Row("QTD_REG_BLC") = QtdeFiliais_C
                RsTemp.Rows.Add(Row)
            End If
            ContadorRegistro0 += 1
        Next

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0150 : CADASTRO DE PESSOAS FÍSICAS E JURÍDICAS
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0150.Count > 0 Then
            ' This branch runs only when R0150 has entries. R0150 itself must not be Nothing,
            ' since .Count is read on it before the loop.
            For Each Reg0150 As Registros.Reg0150 In _moEPCD.R0150
                StrBuilder.Append("|" & Reg0150.REG.Trim & "|")
                StrBuilder.Append(Reg0150.COD_PART.Trim & "|")
                StrBuilder.Append(Reg0150.NOME.Trim() & "|")
                StrBuilder.Append(Reg0150.COD_PAIS.Trim & "|")
                StrBuilder.Append(Reg0150.CNPJ.Trim & "|")
                StrBuilder.Append(Reg0150.CPF.Trim & "|")
                StrBuilder.Append(Reg0150.IE.Trim & "|")
                StrBuilder.Append(Reg0150.COD_MUN.Trim & "|")
                StrBuilder.Append(Reg0150.SUFRAMA.Trim & "|")
                StrBuilder.Append(Reg0150.ENDERECO.Trim & "|")
                StrBuilder.Append(Reg0150.NUM.Trim & "|")
                StrBuilder.Append(Reg0150.COMPL.Trim & "|")
                StrBuilder.Append(Reg0150.BAIRRO.Trim & "|" & Environment.NewLine)
                ' Gravar no arquivo texto
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length)
                ' The tally is created only when the caller passes a positive QtdeReg150, and it
                ' then holds that value. With 3 participants here and QtdeReg150 = 40, the row
                ' records 40. With QtdeReg150 = 0, the lines are still written but no 0150 tally
                ' is added.
                If QtdeReg150 > 0 Then
                    AuxRows = RsTemp.Select("REG_BLC ='" & Reg0150.REG.Trim & "'")
                    If AuxRows.Length = 0 Then
                        Row = RsTemp.NewRow()
                        Row("Reg") = "9900"
                        Row("REG_BLC") = Reg0150.REG.Trim
                        Row("QTD_REG_BLC") = QtdeReg150
                        RsTemp.Rows.Add(Row)
                    End If
                End If
                ' The block counter grows once per written line, whether or not a tally row was
                ' made on this pass.
                ContadorRegistro0 += 1
            Next
        ElseIf QtdeReg150 > 0 Then
            ' When R0150 is empty but the caller passes a positive total, the tally is still
            ' recorded under "0150" with that total. No 0150 line is written in this case, and
            ' ContadorRegistro0 does not change.
            Row = RsTemp.NewRow()
            Row("Reg") = "9900"
            Row("REG_BLC") = "0150"
            Row("QTD_REG_BLC") = QtdeReg150
            RsTemp.Rows.Add(Row)
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0190 : UNIDADES DE MEDIDA
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0190 IsNot Nothing Then
            ' 0190 is a single record, not a collection, so at most one unit-of-measure line is
            ' written per call.
            StrBuilder.Append("|" & _moEPCD.R0190.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.R0190.UNID.Trim & "|")
            StrBuilder.Append(_moEPCD.R0190.DESCR.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' A tally is added only if none exists for the code, and its count is taken from
            ' QtdeFiliais_C, the same parameter used for 0140.
            AuxRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R0190.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = "0190"
                Row("QTD_REG_BLC") = QtdeFiliais_C
                RsTemp.Rows.Add(Row)
            End If
            ContadorRegistro0 += 1
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0200 : TABELA DE IDENTIFICAÇÃO DO ITEM (PRODUTOS E SERVIÇOS)
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0200.Count > 0 Then
            ' Items follow the 0150 pattern: one line per entry in R0200, with the tally driven by
            ' QtdeReg200 instead of the number of lines.
            For Each Reg0200 As Registros.Reg0200 In _moEPCD.R0200
                StrBuilder.Append("|" & Reg0200.REG.Trim & "|")
                StrBuilder.Append(Reg0200.COD_ITEM.Trim & "|")
                StrBuilder.Append(Reg0200.DESCR_ITEM.Trim & "|")
                StrBuilder.Append(Reg0200.COD_BARRA.Trim & "|")
                StrBuilder.Append(Reg0200.COD_ANT_ITEM.Trim & "|")
                StrBuilder.Append(Reg0200.UNID_INV.Trim & "|")
                StrBuilder.Append(Reg0200.TIPO_ITEM.Trim & "|")
                StrBuilder.Append(Reg0200.COD_NCM.Trim & "|")
                StrBuilder.Append(Reg0200.EX_IPI.Trim & "|")
                StrBuilder.Append(Reg0200.COD_GEN.Trim & "|")
                StrBuilder.Append(Reg0200.COD_LST.Trim & "|")
                StrBuilder.Append(Reg0200.ALIQ_ICMS.Trim & "|" & Environment.NewLine)
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length)
                ' Only a positive QtdeReg200 creates the tally. The first item sets it to that
                ' value, and later items find the row and leave it unchanged.
                If QtdeReg200 > 0 Then
                    AuxRows = RsTemp.Select("REG_BLC ='" & Reg0200.REG.Trim & "'")
                    If AuxRows.Length = 0 Then
                        Row = RsTemp.NewRow()
                        Row("Reg") = "9900"
                        Row("REG_BLC") = Reg0200.REG.Trim
                        Row("QTD_REG_BLC") = QtdeReg200
                        RsTemp.Rows.Add(Row)
                    End If
                End If
                ContadorRegistro0 += 1
            Next
        ElseIf QtdeReg200 > 0 Then
            ' When R0200 is empty and QtdeReg200 is positive, the "0200" tally is recorded with no
            ' line written and no change to ContadorRegistro0.
            Row = RsTemp.NewRow()
            Row("Reg") = "9900"
            Row("REG_BLC") = "0200"
            Row("QTD_REG_BLC") = QtdeReg200
            RsTemp.Rows.Add(Row)
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0400 : TABELA DE NATUREZA DA OPERAÇÃO/PRESTAÇÃO DE SERVIÇO
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0400.Count > 0 Then
            ' Each nature-of-operation entry becomes a three-field line: REG, COD_NAT, DESCR_NAT.
            For Each Reg0400 As Registros.Reg0400 In _moEPCD.R0400
                StrBuilder.Append("|" & Reg0400.REG.Trim & "|")
                StrBuilder.Append(Reg0400.COD_NAT.Trim & "|")
                StrBuilder.Append(Reg0400.DESCR_NAT.Trim & "|" & Environment.NewLine)
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length)
                ' Same rule as 0150 and 0200: the tally value is QtdeReg400, set once by the first
                ' entry, and it is skipped entirely when QtdeReg400 is 0.
                If QtdeReg400 > 0 Then
                    AuxRows = RsTemp.Select("REG_BLC ='" & Reg0400.REG.Trim & "'")
                    If AuxRows.Length = 0 Then
                        Row = RsTemp.NewRow()
                        Row("Reg") = "9900"
                        Row("REG_BLC") = Reg0400.REG.Trim
                        Row("QTD_REG_BLC") = QtdeReg400
                        RsTemp.Rows.Add(Row)
                    End If
                End If
                ContadorRegistro0 += 1
            Next
        ElseIf QtdeReg400 > 0 Then
            ' When R0400 is empty and QtdeReg400 is positive, the "0400" tally is still recorded
            ' without any 0400 line.
            Row = RsTemp.NewRow()
            Row("Reg") = "9900"
            Row("REG_BLC") = "0400"
            Row("QTD_REG_BLC") = QtdeReg400
            RsTemp.Rows.Add(Row)
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0450 : TABELA DE INFORMAÇÃO COMPLEMENTAR DO DOCTO. FICAL
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0450 IsNot Nothing Then
            StrBuilder.Append("|" & _moEPCD.R0450.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.R0450.COD_INF.Trim & "|")
            StrBuilder.Append(_moEPCD.R0450.TXT.Trim & "|" & Environment.NewLine)
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' Unlike the tables above, 0450 uses find-or-increment. The first call adds a row with
            ' 1, and each later call that writes a 0450 line adds 1 to it, so after three calls
            ' over the same RsTemp the row reads 3.
            AuxRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R0450.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = "0450"
                Row("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(Row)
            Else
                ' AuxRows(0) is the first row matching the code. Its current count is read back
                ' and increased by one in place, so no new row is added.
                AuxRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistro0 += 1
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0500 : PLANO DE CONTAS CONTÁBEIS
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0500.Count > 0 Then
            ' Each account-plan entry is written as REG followed by eight fields, from DT_ALT
            ' through CNPJ_EST.
            For Each Reg0500 As Registros.Reg0500 In _moEPCD.R0500
                StrBuilder.Append("|" & Reg0500.REG.Trim & "|")
                StrBuilder.Append(Reg0500.DT_ALT.Trim & "|")
                StrBuilder.Append(Reg0500.COD_NAT_CC.Trim & "|")
                StrBuilder.Append(Reg0500.IND_CTA.Trim & "|")
                StrBuilder.Append(Reg0500.NIVEL.Trim & "|")
                StrBuilder.Append(Reg0500.COD_CTA.Trim & "|")
                StrBuilder.Append(Reg0500.NOME_CTA.Trim & "|")
                StrBuilder.Append(Reg0500.COD_CTA_REF.Trim & "|")
                StrBuilder.Append(Reg0500.CNPJ_EST.Trim & "|" & Environment.NewLine)
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length)
                ' The tally value is QtdeReg500, added only by the first entry and only when
                ' QtdeReg500 is positive.
                If QtdeReg500 > 0 Then
                    AuxRows = RsTemp.Select("REG_BLC ='" & Reg0500.REG.Trim & "'")
                    If AuxRows.Length = 0 Then
                        Row = RsTemp.NewRow()
                        Row("Reg") = "9900"
                        Row("REG_BLC") = Reg0500.REG.Trim
                        Row("QTD_REG_BLC") = QtdeReg500
                        RsTemp.Rows.Add(Row)
                    End If
                End If
                ContadorRegistro0 += 1
            Next
        ElseIf QtdeReg500 > 0 Then
            ' When R0500 is empty and QtdeReg500 is positive, the "0500" tally is recorded with
            ' that total and no 0500 line is written.
            Row = RsTemp.NewRow()
            Row("Reg") = "9900"
            Row("REG_BLC") = "0500"
            Row("QTD_REG_BLC") = QtdeReg500
            RsTemp.Rows.Add(Row)
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0900 : COMPOSIÇÃO DAS RECEITAS DO PERÍODO
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0900 IsNot Nothing Then
            StrBuilder.Append("|" & _moEPCD.R0900.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_BLOCO_A.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_NRB_BLOCO_A.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_BLOCO_C.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_NRB_BLOCO_C.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_BLOCO_D.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_NRB_BLOCO_D.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_BLOCO_F.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_NRB_BLOCO_F.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_BLOCO_I.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_NRB_BLOCO_I.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_BLOCO_1.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_NRB_BLOCO_1.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_PERIODO.Trim & "|")
            StrBuilder.Append(_moEPCD.R0900.REC_TOTAL_NRB_PERÍODO.Trim & "|" & Environment.NewLine)
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' For 0900, the tally is handed to SomaRegistro9900 with the record code, instead of
            ' the inline RsTemp lookup used by the other records.
            SomaRegistro9900(_moEPCD.R0900.REG)
            ContadorRegistro0 += 1
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO 0990 : ENCERRAMENTO DO BLOCO 0 (BLOCO "0")
        ' ---------------------------------------------------------------------------
        If _moEPCD.R0990 IsNot Nothing Then
            ' The counter is raised before the line is built so that the count includes the 0990
            ' line itself. If 0000, 0001, 0100, 0110 and two 0140 lines were counted from a start
            ' of 0, the counter is 6 here and the line written is |0990|7|.
            ContadorRegistro0 += 1
            StrBuilder.Append("|" & _moEPCD.R0990.REG.Trim & "|")
            StrBuilder.Append(ContadorRegistro0.ToString & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' The 0990 tally is added with count 1 only when none exists. A later call finds the
            ' row and leaves it at 1.
            AuxRows = RsTemp.Select("REG_BLC ='" & _moEPCD.R0990.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = _moEPCD.R0990.REG.Trim
                Row("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(Row)
            End If
        End If
        RsTemp.Dispose()
    End Sub

    ''' <summary>
    ''' Block A records are written in order A001, A010, then each A100 followed by its A170 items,
    ''' and finally A990. Every tally here uses find-or-increment on RsTemp, so counts accumulate
    ''' across calls: two calls that each write one A010 leave the A010 tally at 2. The A100
    ''' collection, and each document's A170 collection, must not be Nothing.
    ''' </summary>
    Sub GerarArquivoTexto_Bloco_A(ByVal _moEPCD As Escrituracao_PisCofins_Digital, Optional ByVal StrFilial As String = "", Optional ByVal FinalArquivo As Integer = 0, Optional ByVal QtdeFiliais_C As Integer = 0, Optional ByVal QtdeReg150 As Long = 0, Optional ByVal QtdeReg200 As Long = 0, Optional ByVal QtdeReg400 As Long = 0, Optional ByVal QtdeFiliais_A As Integer = 0)
        Dim Row As DataRow
        Dim AuxRows() As DataRow
        Dim StrBuilder As New Text.StringBuilder

        Dim Data_Fim As String

        Data_Fim = FRM_PISCOFINS.MSK_DT_FIM.Text

        ' ---------------------------------------------------------------------------
        ' REGISTRO A001 : ABERTURA DO BLOCO A (PRESTADORES DE SERVIÇO)
        ' ---------------------------------------------------------------------------
        If _moEPCD.A001 IsNot Nothing Then
            ' A001 is written as REG and IND_MOV only, the same two-field layout as 0001.
            StrBuilder.Append("|" & _moEPCD.A001.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.A001.IND_MOV.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length())
            ' The tally is added with 1 on the first call and raised by 1 on each later call that
            ' writes an A001.
            AuxRows = RsTemp.Select("REG_BLC ='" & _moEPCD.A001.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = _moEPCD.A001.REG.Trim
                Row("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(Row)
            Else
                AuxRows(0)("QTD_REG_BLC") += 1
            End If
            ' ContadorRegistroA, like ContadorRegistro0, is not reset in this method. The A990
            ' line reports the total it reaches, starting from its value on entry.
            ContadorRegistroA += 1
        End If
        ' ---------------------------------------------------------------------------
        ' REGISTRO A010 : IDENTIFICAÇÃO DO ESTABELECIMENTO
        ' ---------------------------------------------------------------------------
        If _moEPCD.A010 IsNot Nothing Then
            ' The A010 line carries only the establishment CNPJ after REG.
            StrBuilder.Append("|" & _moEPCD.A010.REG.Trim & "|")
            StrBuilder.Append(_moEPCD.A010.CNPJ.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length())
            ' The lookup uses the record's REG, while a new row stores the literal "A010". Either
            ' way, later calls that find the row add 1 to it.
            AuxRows = RsTemp.Select("REG_BLC ='" & _moEPCD.A010.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = "A010"
                Row("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(Row)
            Else
                AuxRows(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroA += 1
        End If

        ' ---------------------------------------------------------------------------
        ' REGISTRO A100 : DOCUMENTO - NOTA FISCAL DE SERVIÇOS
        ' ---------------------------------------------------------------------------
        For Each RegA100 As Registros.RegA100 In _moEPCD.A100
            ' Each A100 document line is followed directly by its own A170 item lines, before the
            ' next A100 is written, because the item loop runs inside the document loop.
            StrBuilder.Append("|" & RegA100.REG.Trim() & "|")
            StrBuilder.Append(RegA100.IND_OPER.Trim & "|")
            StrBuilder.Append(RegA100.IND_EMIT.Trim & "|")
            StrBuilder.Append(RegA100.COD_PART.Trim & "|")
            StrBuilder.Append(RegA100.COD_SIT.Trim & "|")
            StrBuilder.Append(RegA100.SER.Trim & "|")
            StrBuilder.Append(RegA100.SUBSER.Trim & "|")
            StrBuilder.Append(RegA100.NUM_DOC.Trim & "|")
            StrBuilder.Append(RegA100.CHV_NFSE.Trim & "|")
            StrBuilder.Append(RegA100.DT_DOC.Trim & "|")
            StrBuilder.Append(RegA100.DT_EXE_SERV.Trim & "|")
            StrBuilder.Append(RegA100.VL_DOC.Trim & "|")
            StrBuilder.Append(RegA100.IND_PGTO.Trim & "|")
            StrBuilder.Append(RegA100.VL_DESC.Trim & "|")
            StrBuilder.Append(RegA100.VL_BC_PIS.Trim & "|")
            StrBuilder.Append(RegA100.VL_PIS.Trim & "|")
            StrBuilder.Append(RegA100.VL_BC_COFINS.Trim & "|")
            StrBuilder.Append(RegA100.VL_COFINS.Trim & "|")
            StrBuilder.Append(RegA100.VL_PIS_RET.Trim & "|")
            StrBuilder.Append(RegA100.VL_COFINS_RET.Trim & "|")
            StrBuilder.Append(RegA100.VL_ISS.Trim & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' The document line is counted before its items, so the counter follows the order of
            ' lines in the file.
            ContadorRegistroA += 1

            ' Documents and items keep separate tallies. With 2 documents of 3 items each, the
            ' A100 tally ends at 2, the A170 tally at 6, and ContadorRegistroA grows by 8.
            AuxRows = RsTemp.Select("REG_BLC ='" & RegA100.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = RegA100.REG.Trim
                Row("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(Row)
            Else
                AuxRows(0)("QTD_REG_BLC") += 1
            End If

            ' ---------------------------------------------------------------------------
            ' REGISTRO A170 : COMPLEMENTO DO DOCUMENTO - ITENS DO DOCUMENTO
            ' ---------------------------------------------------------------------------
            For Each RegA170 As Registros.RegA170 In RegA100.A170
                ' Each item line has REG followed by 17 fields, from NUM_ITEM to COD_CCUS,
                ' covering the PIS and COFINS bases, rates and values.
                StrBuilder.Append("|" & RegA170.REG.Trim & "|")
                StrBuilder.Append(RegA170.NUM_ITEM.Trim & "|")
                StrBuilder.Append(RegA170.COD_ITEM.Trim & "|")
                StrBuilder.Append(RegA170.DESCR_COMPL.Trim & "|")
                StrBuilder.Append(RegA170.VL_ITEM.Trim & "|")
                StrBuilder.Append(RegA170.VL_DESC.Trim & "|")
                StrBuilder.Append(RegA170.NAT_BC_CRED.Trim & "|")
                StrBuilder.Append(RegA170.IND_ORIG_CRED.Trim & "|")
                StrBuilder.Append(RegA170.CST_PIS.Trim & "|")
                StrBuilder.Append(RegA170.VL_BC_PIS.Trim & "|")
                StrBuilder.Append(RegA170.ALIQ_PIS.Trim & "|")
                StrBuilder.Append(RegA170.VL_PIS.Trim & "|")
                StrBuilder.Append(RegA170.CST_COFINS.Trim & "|")
                StrBuilder.Append(RegA170.VL_BC_COFINS.Trim & "|")
                StrBuilder.Append(RegA170.ALIQ_COFINS.Trim & "|")
                StrBuilder.Append(RegA170.VL_COFINS.Trim & "|")
                StrBuilder.Append(RegA170.COD_CTA.Trim & "|")
                StrBuilder.Append(RegA170.COD_CCUS.Trim & "|" & Environment.NewLine)
                ' Gravar no arquivo texto
                Util.arquivo.Flush()
                Util.arquivo.Write(StrBuilder)
                StrBuilder.Remove(0, StrBuilder.Length)
                ' Every item adds 1 to the single A170 tally, so the row ends up holding the item
                ' count across all documents and all calls.
                AuxRows = RsTemp.Select("REG_BLC ='" & RegA170.REG.Trim & "'")
                If AuxRows.Length = 0 Then
                    Row = RsTemp.NewRow()
                    Row("Reg") = "9900"
                    Row("REG_BLC") = RegA170.REG.Trim
                    Row("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(Row)
                Else
                    AuxRows(0)("QTD_REG_BLC") += 1
                End If
                ' Each item line also adds 1 to the block counter, alongside its document line.
                ContadorRegistroA += 1
            Next
        Next

        ' ---------------------------------------------------------------------------
        ' REGISTRO A990 : ENCERRAMENTO DO BLOCO A
        ' ---------------------------------------------------------------------------
        If _moEPCD.A990 IsNot Nothing Then
            ' The counter is raised before writing so the total includes the A990 line. With one
            ' A001, one A010 and one A100 with two A170 lines from a start of 0, the counter is 5
            ' and |A990|6| is written.
            ContadorRegistroA += 1
            StrBuilder.Append("|" & _moEPCD.A990.REG.Trim & "|")
            StrBuilder.Append(ContadorRegistroA.ToString & "|" & Environment.NewLine)
            ' Gravar no arquivo texto
            Util.arquivo.Flush()
            Util.arquivo.Write(StrBuilder)
            StrBuilder.Remove(0, StrBuilder.Length)
            ' Unlike 0990, the A990 tally uses find-or-increment, so it grows by one on every call
            ' that writes an A990 line.
            AuxRows = RsTemp.Select("REG_BLC ='" & _moEPCD.A990.REG.Trim & "'")
            If AuxRows.Length = 0 Then
                Row = RsTemp.NewRow()
                Row("Reg") = "9900"
                Row("REG_BLC") = _moEPCD.A990.REG.Trim
                Row("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(Row)
            Else
                AuxRows(0)("QTD_REG_BLC") += 1
            End If
        End If
    End Sub

End Class
