' Writes blocks 1 and 9 of a pipe-delimited tax bookkeeping text file. Block 1 holds records 1001,
' 1100, 1500 and 1990. Block 9 holds 9001, the 9900 summary lines, 9990 and 9999. Each record is
' built as one line in a StringBuilder and written to the shared writer Util.arquivo. Both methods
' also update two pieces of shared state: the table RsTemp, which holds one 9900 row per record
' type with its count, and the block counters ContadorRegistro1 and ContadorRegistro9. Block 9 has
' to run after every other block, because it turns RsTemp into 9900 lines, disposes RsTemp, and
' sums all the block counters for record 9999.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data.Common
Imports VB = Microsoft.VisualBasic
Imports PisCofins.PisCofins.Infra
Imports PisCofins.PisCofins.Registros
Imports PisCofins.PisCofins.Util
Imports PisCofins.PisCofins.Servicos.DAL.DALSQL

Partial Public Class SpedPisCofins

#Region "Campos Privados"

    ''' <summary>
    ''' Emits block 1 in a fixed order: opening, credit records, then closing. QtdeReg1100 and
    ''' QtdeReg1500 come from the caller and become the 9900 counts for those types, so they are not
    ''' derived from the lines written here. If a count is 0, that type gets no 9900 row even when
    ''' its records are written.
    ''' </summary>
    Public Sub GerarArquivoTexto_Bloco_1(_moEPCD As Escrituracao_PisCofins_Digital, QtdeReg1100 As Integer, QtdeReg1500 As Integer)

        'Registro tipo 1001 - Abertura do Bloco 1
        Dim linha As New StringBuilder
        Dim datafim As String = ""
        Dim rsValor As DataRow()
        datafim = FRM_PISCOFINS.MSK_DT_FIM.Text

        Dim row_DT_Acumula_Temp As DataRow

        ' The opening record is written only when present. Its type is added to RsTemp with count
        ' 1 unless a row for it already exists.
        If _moEPCD.R1001 IsNot Nothing Then

            linha.Append("|" + _moEPCD.R1001.REG.Trim + "|")
            linha.Append(_moEPCD.R1001.IND_MOV.Trim() + "|" + Environment.NewLine)

            'gravação do registro
            Util.arquivo.Flush()
            Util.arquivo.Write(linha)
            ' The builder is cleared after each write so it can be reused for the next record's
            ' line.
            linha.Remove(0, linha.Length)
            rsValor = RsTemp.Select("REG_BLC ='" & _moEPCD.R1001.REG.Trim() & "'")
            If rsValor.Length = 0 Then
                row_DT_Acumula_Temp = RsTemp.NewRow
                row_DT_Acumula_Temp("Reg") = "9900"
                row_DT_Acumula_Temp("REG_BLC") = _moEPCD.R1001.REG.Trim()
                row_DT_Acumula_Temp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(row_DT_Acumula_Temp)
            End If

            'Contadores do Bloco1
            ContadorRegistro1 = ContadorRegistro1 + 1
        End If

        Dim c1100 As Reg1100
        Dim c1500 As Reg1500

        If _moEPCD.R1100.Count > 0 Then

            For Each c1100 In _moEPCD.R1100

                ' Emits the 18 fields in this exact order, each trimmed and ended by a pipe, with
                ' a leading pipe before REG. Any field that is Nothing would fail at Trim.
                linha.Append("|" + c1100.REG.Trim + "|")
                linha.Append(c1100.PER_APU_CRED.Trim() + "|")
                linha.Append(c1100.ORIG_CRED.Trim() + "|")
                linha.Append(c1100.CNPJ_SUC.Trim() + "|")
                linha.Append(c1100.COD_CRED.Trim() + "|")
                linha.Append(c1100.VL_CRED_APU.Trim() + "|")
                linha.Append(c1100.VL_CRED_EXT_APU.Trim() + "|")
                linha.Append(c1100.VL_TOT_CRED_APU.Trim() + "|")
                linha.Append(c1100.VL_CRED_DESC_PA_ANT.Trim() + "|")
                linha.Append(c1100.VL_CRED_PER_PA_ANT.Trim() + "|")
                linha.Append(c1100.VL_CRED_DCOMP_PA_ANT.Trim() + "|")
                linha.Append(c1100.SD_CRED_DISP_EFD.Trim() + "|")
                linha.Append(c1100.VL_CRED_DESC_EFD.Trim() + "|")
                linha.Append(c1100.VL_CRED_PER_EFD.Trim() + "|")
                linha.Append(c1100.VL_CRED_DCOMP_EFD.Trim() + "|")
                linha.Append(c1100.VL_CRED_TRANS.Trim() + "|")
                linha.Append(c1100.VL_CRED_OUT.Trim() + "|")
                linha.Append(c1100.SLD_CRED_FIM.Trim + "|" + Environment.NewLine)



                'gravação do registro
                Util.arquivo.Flush()
                Util.arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                ' Only the first 1100 record creates the 9900 row, because later records find that
                ' row and skip it. For example, with 3 records and QtdeReg1100 = 3, the table gets
                ' one row "1100" with count 3.
                If QtdeReg1100 > 0 Then


                    rsValor = RsTemp.Select("REG_BLC ='" & c1100.REG.Trim() & "'")

                    If rsValor.Length = 0 Then
                        row_DT_Acumula_Temp = RsTemp.NewRow
                        row_DT_Acumula_Temp("Reg") = "9900"
                        row_DT_Acumula_Temp("REG_BLC") = c1100.REG.Trim()
                        row_DT_Acumula_Temp("QTD_REG_BLC") = QtdeReg1100
                        RsTemp.Rows.Add(row_DT_Acumula_Temp)
                    End If
                End If


                'Contadores do Bloco1
                ContadorRegistro1 = ContadorRegistro1 + 1
            Next

        Else
            ' The caller may report 1100 records even when this list is empty. The type code is
            ' then written literally, since there is no record to read it from.
            If QtdeReg1100 > 0 Then
                row_DT_Acumula_Temp = RsTemp.NewRow
                row_DT_Acumula_Temp("Reg") = "9900"
                row_DT_Acumula_Temp("REG_BLC") = "1100"
                row_DT_Acumula_Temp("QTD_REG_BLC") = QtdeReg1100
                RsTemp.Rows.Add(row_DT_Acumula_Temp)
            End If

        End If

        ' Mirrors the 1100 handling, using the same field layout and the caller-supplied
        ' QtdeReg1500.
        If _moEPCD.R1500.Count > 0 Then

            For Each c1500 In _moEPCD.R1500

                linha.Append("|" + c1500.REG.Trim + "|")
                linha.Append(c1500.PER_APU_CRED.Trim() + "|")
                linha.Append(c1500.ORIG_CRED.Trim() + "|")
                linha.Append(c1500.CNPJ_SUC.Trim() + "|")
                linha.Append(c1500.COD_CRED.Trim() + "|")
                linha.Append(c1500.VL_CRED_APU.Trim() + "|")
                linha.Append(c1500.VL_CRED_EXT_APU.Trim() + "|")
                linha.Append(c1500.VL_TOT_CRED_APU.Trim() + "|")
                linha.Append(c1500.VL_CRED_DESC_PA_ANT.Trim() + "|")
                linha.Append(c1500.VL_CRED_PER_PA_ANT.Trim() + "|")
                linha.Append(c1500.VL_CRED_DCOMP_PA_ANT.Trim() + "|")
                linha.Append(c1500.SD_CRED_DISP_EFD.Trim() + "|")
                linha.Append(c1500.VL_CRED_DESC_EFD.Trim() + "|")
                linha.Append(c1500.VL_CRED_PER_EFD.Trim() + "|")
                linha.Append(c1500.VL_CRED_DCOMP_EFD.Trim() + "|")
                linha.Append(c1500.VL_CRED_TRANS.Trim() + "|")
                linha.Append(c1500.VL_CRED_OUT.Trim() + "|")
                linha.Append(c1500.SLD_CRED_FIM.Trim + "|" + Environment.NewLine)

                'gravação do registro
                Util.arquivo.Flush()
                Util.arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                If QtdeReg1500 > 0 Then


                    rsValor = RsTemp.Select("REG_BLC ='" & c1500.REG.Trim() & "'")
                    If rsValor.Length = 0 Then
                        row_DT_Acumula_Temp = RsTemp.NewRow
                        row_DT_Acumula_Temp("Reg") = "9900"
                        row_DT_Acumula_Temp("REG_BLC") = c1500.REG.Trim()
                        row_DT_Acumula_Temp("QTD_REG_BLC") = QtdeReg1500
                        RsTemp.Rows.Add(row_DT_Acumula_Temp)
                    End If
                End If

                'Contadores do Bloco1
                ContadorRegistro1 = ContadorRegistro1 + 1
            Next
        Else
            If QtdeReg1500 > 0 Then
                row_DT_Acumula_Temp = RsTemp.NewRow
                row_DT_Acumula_Temp("Reg") = "9900"
                row_DT_Acumula_Temp("REG_BLC") = "1500"
                row_DT_Acumula_Temp("QTD_REG_BLC") = QtdeReg1500
                RsTemp.Rows.Add(row_DT_Acumula_Temp)
            End If
        End If

        ' The counter is incremented before it is written so the closing record counts itself. For
        ' example, 1001 plus two 1100 records gives 3, and 1990 then writes 4.
        If _moEPCD.R1990 IsNot Nothing Then

            ContadorRegistro1 = ContadorRegistro1 + 1

            linha.Append("|" + _moEPCD.R1990.REG.Trim + "|")
            linha.Append(ContadorRegistro1.ToString() + "|" + Environment.NewLine)

            'gravação do registro
            Util.arquivo.Flush()
            Util.arquivo.Write(linha)
            linha.Remove(0, linha.Length)
            rsValor = RsTemp.Select("REG_BLC ='" & _moEPCD.R1990.REG.Trim() & "'")

            If rsValor.Length = 0 Then
                row_DT_Acumula_Temp = RsTemp.NewRow
                row_DT_Acumula_Temp("Reg") = "9900"
                row_DT_Acumula_Temp("REG_BLC") = _moEPCD.R1990.REG.Trim()
                row_DT_Acumula_Temp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(row_DT_Acumula_Temp)
            Else
                ' An existing row for this type has its count raised by one instead of a second
                ' row being added.
                rsValor(0)("QTD_REG_BLC") = rsValor(0)("QTD_REG_BLC") + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Emits block 9. Record 9001 is always handled, but the 9900, 9990 and 9999 lines are written
    ''' only when FinalArquivo is non-zero. The remaining optional parameters are not read by this
    ''' code.
    ''' </summary>
    Public Sub GerarArquivoTexto_Bloco_9(_moEPCD As Escrituracao_PisCofins_Digital, Optional StrFilial As String = "", Optional FinalArquivo As Integer = 0, Optional QtdeFiliais_C As Integer = 0, Optional QtdeReg150 As Long = 0, Optional QtdeReg200 As Long = 0, Optional QtdeReg400 As Long = 0, Optional QtdeFiliais_A As Integer = 0)

        'Registro tipo 9001 - Abertura do Bloco 9
        Dim linha As New StringBuilder
        Dim datafim As String = ""
        Dim rsValor As DataRow()
        datafim = FRM_PISCOFINS.MSK_DT_FIM.Text

        Dim row_DT_Acumula_Temp As DataRow

        If _moEPCD.R9001 IsNot Nothing Then
            linha.Append("|" + _moEPCD.R9001.REG.Trim + "|")
            linha.Append(_moEPCD.R9001.IND_MOV.Trim() + "|" + Environment.NewLine)

            'gravação do registro
            Util.arquivo.Flush()
            Util.arquivo.Write(linha)
            linha.Remove(0, linha.Length)

            'Contadores do Bloco9
            ContadorRegistro9 = ContadorRegistro9 + 1

            rsValor = RsTemp.Select("REG_BLC ='" & _moEPCD.R9001.REG.Trim() & "'")
            If rsValor.Length = 0 Then
                row_DT_Acumula_Temp = RsTemp.NewRow
                row_DT_Acumula_Temp("Reg") = "9900"
                row_DT_Acumula_Temp("REG_BLC") = _moEPCD.R9001.REG.Trim()
                row_DT_Acumula_Temp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(row_DT_Acumula_Temp)
            Else
                ' Same rule as for 1990: a repeated opening bumps the existing count rather than
                ' adding a row.
                rsValor(0)("QTD_REG_BLC") = rsValor(0)("QTD_REG_BLC") + 1
            End If
        End If

        ' The Integer is treated as a Boolean, so any non-zero value triggers the final lines.
        If FinalArquivo Then
            row_DT_Acumula_Temp = RsTemp.NewRow
            row_DT_Acumula_Temp("Reg") = "9900"
            row_DT_Acumula_Temp("REG_BLC") = "9900"
            ' RsTemp already has N rows, and this row plus the 9990 and 9999 rows make N + 3. That
            ' equals the number of 9900 lines the loop below writes. For example, with 10 existing
            ' rows this row's count is 13 and 13 lines follow.
            row_DT_Acumula_Temp("QTD_REG_BLC") = RsTemp.Rows.Count + 3
            RsTemp.Rows.Add(row_DT_Acumula_Temp)

            '**********************************************************************
            row_DT_Acumula_Temp = RsTemp.NewRow
            row_DT_Acumula_Temp("Reg") = "9900"
            row_DT_Acumula_Temp("REG_BLC") = "9990"
            row_DT_Acumula_Temp("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(row_DT_Acumula_Temp)

            '**********************************************************************
            row_DT_Acumula_Temp = RsTemp.NewRow
            row_DT_Acumula_Temp("Reg") = "9900"
            row_DT_Acumula_Temp("REG_BLC") = "9999"
            row_DT_Acumula_Temp("QTD_REG_BLC") = 1
            RsTemp.Rows.Add(row_DT_Acumula_Temp)
            '**********************************************************************

            Dim K As Integer
            ' Writes one |9900|type|count| line per RsTemp row, in insertion order. Each line also
            ' counts toward block 9.
            For K = 0 To RsTemp.Rows.Count - 1
                linha.Append("|" & RsTemp.Rows(K)("REG").Trim & "|")
                linha.Append(RsTemp.Rows(K)("REG_BLC").Trim & "|")
                linha.Append(RsTemp.Rows(K)("QTD_REG_BLC") & "|" & Environment.NewLine)

                'gravação do registro
                Util.arquivo.Flush()
                Util.arquivo.Write(linha)
                linha.Remove(0, linha.Length)

                'Contadores do Bloco9
                ContadorRegistro9 = ContadorRegistro9 + 1
            Next

            If _moEPCD.R9990 IsNot Nothing Then

                ' The counter already holds 9001 plus every 9900 line, and this increment adds
                ' 9990 itself. The extra +1 on the written value accounts for the 9999 line that
                ' follows. For example, 1 + 13 + 1 = 15 is stored and 16 is written.
                ContadorRegistro9 = ContadorRegistro9 + 1 'Contando o proprio registro 9990
                linha.Append("|" + _moEPCD.R9990.REG.Trim + "|")
                linha.Append((ContadorRegistro9 + 1).ToString + "|" + Environment.NewLine)


                'gravação do registro
                Util.arquivo.Flush()
                Util.arquivo.Write(linha)
                linha.Remove(0, linha.Length)
            End If

            'Contadores do Bloco9
            If _moEPCD.R9999 IsNot Nothing Then
                ' This increment is the same 9999 line that 9990 already included through its +1.
                ' After it, ContadorRegistro9 matches the block total written above.
                ContadorRegistro9 = ContadorRegistro9 + 1
                linha.Append("|" + _moEPCD.R9999.REG.Trim + "|")
                ' The file total is the sum of every block's counter, so all the other blocks must
                ' already have been generated.
                linha.Append((ContadorRegistro0 + ContadorRegistroA + ContadorRegistroC + ContadorRegistroD + ContadorRegistroF + ContadorRegistroM + ContadorRegistro1 + ContadorRegistro9).ToString + "|" + Environment.NewLine)
                ' Any "##" text in the line being built is replaced with that same grand total
                ' before writing.
                linha.Replace("##", (ContadorRegistro0 + ContadorRegistroA + ContadorRegistroC + ContadorRegistroD + ContadorRegistroF + ContadorRegistroM + ContadorRegistro1 + ContadorRegistro9).ToString)

                'gravação do registro
                Util.arquivo.Flush()
                Util.arquivo.Write(linha)
                linha.Remove(0, linha.Length)
            End If
        End If

        ' RsTemp is disposed even when FinalArquivo is zero, so no later block can add to it.
        RsTemp.Dispose()


    End Sub

#End Region

End Class
