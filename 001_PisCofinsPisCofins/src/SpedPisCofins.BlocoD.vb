' Writes the D block of a pipe-delimited text file, one line per record, through the shared writer
' arquivo. Each line has the form "|REG|field|...|" followed by a newline. The records are written
' in tree order: the optional opening D001, then each D010 branch with its filtered D100 and D500
' documents and their child lines, then the optional closing D990. Every written line adds one to
' the shared counter ContadorRegistroD, and the closing D990 reports that total. Alongside the
' output, the code keeps one "9900" row per record type in the shared table RsTemp, holding how
' many lines of that type were written.
Imports PisCofins.PisCofins.Registros
Imports System.Text
Imports System.Data.SqlClient
Partial Public Class SpedPisCofins
#Region "Bloco D - pag 50"

    ''' <summary>
    ''' Only _moEPCD and QtdeFiliais_D are read here. Output order follows call order, so the caller
    ''' must have opened arquivo and prepared RsTemp with the columns Reg, REG_BLC and QTD_REG_BLC
    ''' before calling.
    ''' </summary>
    Sub GerarArquivoTexto_Bloco_D(_moEPCD As Escrituracao_PisCofins_Digital, Optional StrFilial As String = "", Optional FinalArquivo As Integer = 0, Optional QtdeFiliais_D As Integer = 0, Optional QtdeReg150 As Long = 0, Optional QtdeReg200 As Long = 0, Optional QtdeReg400 As Long = 0, Optional QtdeFiliais_A As Integer = 0)
        Dim VarLinha As New StringBuilder
        Dim VarPeriodo As String = ""
        VarPeriodo = FRM_PISCOFINS.MSK_DT_FIM.Text
        Dim varcodfil As Integer
        ' Rows holds the result of each RsTemp lookup for the current record type. An empty result
        ' means this is the first line of that type, so a new "9900" row is added; otherwise the
        ' existing row's count is raised.
        Dim Rows As DataRow()
        Dim NewRow As DataRow


        ' D001 is written only when present, at most once, and before every other line of the
        ' block.
        If _moEPCD.D001 IsNot Nothing Then
            VarLinha.Append("|" & _moEPCD.D001.REG.Trim & "|")
            VarLinha.Append(_moEPCD.D001.IND_MOV.Trim & "|" & Environment.NewLine)
            arquivo.Flush()
            arquivo.Write(VarLinha)
            ' Clearing the builder after each write keeps every record on its own line. Without
            ' it, earlier records would be written again with each later one.
            VarLinha.Remove(0, VarLinha.Length)
            ' The D001 row is added with a count of 1 only if it is missing, and it is never
            ' incremented. A repeated call finding the row already present leaves its count
            ' unchanged.
            Rows = RsTemp.Select("REG_BLC ='" & _moEPCD.D001.REG.Trim & "'")
            If Rows.Length = 0 Then
                NewRow = RsTemp.NewRow
                NewRow("Reg") = "9900"
                NewRow("REG_BLC") = _moEPCD.D001.REG.Trim
                NewRow("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(NewRow)
            End If

            ' The counter is shared across calls, so its final value depends on its value on
            ' entry.
            ContadorRegistroD += 1

        End If


        ' Each D010 starts one branch. Its COD_FILIAL becomes the key that selects which D100 and
        ' D500 documents belong under it.
        For Each reg_D010 As RegD010 In _moEPCD.D010

            varcodfil = reg_D010.COD_FILIAL
            VarLinha.Append("|" & reg_D010.REG.Trim & "|")
            VarLinha.Append(reg_D010.CNPJ.Trim & "|" & Environment.NewLine)

            ContadorRegistroD += 1

            arquivo.Flush()
            arquivo.Write(VarLinha)
            VarLinha.Remove(0, VarLinha.Length)

            ' The D010 count is not tallied line by line. It is set once to the caller's
            ' QtdeFiliais_D when the first D010 is written, and later D010 lines find the row and
            ' leave it unchanged. With three D010 entries and QtdeFiliais_D = 3, the row shows 3;
            ' with QtdeFiliais_D = 0 it shows 0 whatever was written.
            Rows = RsTemp.Select("REG_BLC ='" & reg_D010.REG.Trim & "'")
            If Rows.Length = 0 Then
                NewRow = RsTemp.NewRow
                NewRow("Reg") = "9900"
                NewRow("REG_BLC") = "D010"
                NewRow("QTD_REG_BLC") = QtdeFiliais_D
                RsTemp.Rows.Add(NewRow)
            End If

            ' The filter compares strings, so COD_FILIAL must match the text of the number
            ' exactly. For branch 3 the key is "3", and a document stored as "03" would not be
            ' written under any branch.
            For Each reg_D100 As RegD100 In _moEPCD.D100.Where(Function(a) a.COD_FILIAL = CStr(varcodfil))
                ' Field order here fixes the column position in the output line. Every field is
                ' trimmed, so a null field would fail at Trim.
                VarLinha.Append("|" & reg_D100.REG.Trim & "|")
                VarLinha.Append(reg_D100.IND_OPER.Trim & "|")
                VarLinha.Append(reg_D100.IND_EMIT.Trim & "|")
                VarLinha.Append(reg_D100.COD_PART.Trim & "|")
                VarLinha.Append(reg_D100.COD_MOD.Trim & "|")
                VarLinha.Append(reg_D100.COD_SIT.Trim & "|")
                VarLinha.Append(reg_D100.SER.Trim & "|")
                VarLinha.Append(reg_D100.SUBSER.Trim & "|")
                VarLinha.Append(reg_D100.NUM_DOC.Trim & "|")
                VarLinha.Append(reg_D100.CHV_CTE.Trim & "|")
                VarLinha.Append(reg_D100.dt_doc.Trim & "|")
                VarLinha.Append(reg_D100.DT_A_P.Trim & "|")
                VarLinha.Append(reg_D100.TP_CTe.Trim & "|")
                VarLinha.Append(reg_D100.CHV_CTE_REF.Trim & "|")
                VarLinha.Append(reg_D100.VL_DOC.Trim & "|")
                VarLinha.Append(reg_D100.VL_DESC.Trim & "|")
                VarLinha.Append(reg_D100.IND_FRT.Trim & "|")
                VarLinha.Append(reg_D100.VL_SERV.Trim & "|")
                VarLinha.Append(reg_D100.VL_BC_ICMS.Trim & "|")
                VarLinha.Append(reg_D100.VL_ICMS.Trim & "|")
                VarLinha.Append(reg_D100.VL_NT.Trim & "|")
                VarLinha.Append(reg_D100.COD_INF.Trim & "|")
                VarLinha.Append(reg_D100.COD_CTA.Trim & "|" & Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(VarLinha)
                VarLinha.Remove(0, VarLinha.Length)
                ContadorRegistroD += 1

                ' Unlike D001 and D010, document types are counted per line. The first D100 adds a
                ' row with 1, and each later D100 in any branch adds 1 to it.
                Rows = RsTemp.Select("REG_BLC ='" & reg_D100.REG.Trim & "'")

                If Rows.Length = 0 Then
                    NewRow = RsTemp.NewRow
                    NewRow("Reg") = "9900"
                    NewRow("REG_BLC") = reg_D100.REG.Trim
                    NewRow("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(NewRow)
                Else
                    Rows(0)("QTD_REG_BLC") += 1
                End If

                ' The D101 lines of a document are written right after its D100 line and before
                ' its D105 lines. That placement is what ties each child line to its parent in the
                ' file.
                For Each reg_D101 As RegD101 In reg_D100.D101
                    VarLinha.Append("|" & reg_D101.REG.Trim & "|")
                    VarLinha.Append(reg_D101.IND_NAT_FRT.Trim & "|")
                    VarLinha.Append(reg_D101.VL_ITEM.Trim & "|")
                    VarLinha.Append(reg_D101.CST_PIS.Trim & "|")
                    VarLinha.Append(reg_D101.NAT_BC_CRED.Trim & "|")
                    VarLinha.Append(reg_D101.VL_BC_PIS.Trim & "|")
                    VarLinha.Append(reg_D101.ALIQ_PIS.Trim & "|")
                    VarLinha.Append(reg_D101.VL_PIS.Trim & "|")
                    VarLinha.Append(reg_D101.COD_CTA.Trim & "|" & Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(VarLinha)
                    VarLinha.Remove(0, VarLinha.Length)

                    ' The D101 lines of all documents share one counter row. Two D100 documents
                    ' with two D101 lines each end with QTD_REG_BLC = 4.
                    Rows = RsTemp.Select("REG_BLC ='" & reg_D101.REG.Trim & "'")
                    If Rows.Length = 0 Then
                        NewRow = RsTemp.NewRow
                        NewRow("Reg") = "9900"
                        NewRow("REG_BLC") = reg_D101.REG.Trim
                        NewRow("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(NewRow)
                    Else
                        Rows(0)("QTD_REG_BLC") += 1
                    End If

                    ContadorRegistroD += 1

                Next

                ' The D105 lines follow all D101 lines of the same document. They use the same
                ' line layout but carry the COFINS fields in place of the PIS ones.
                For Each reg_D105 As RegD105 In reg_D100.D105
                    VarLinha.Append("|" & reg_D105.REG.Trim & "|")
                    VarLinha.Append(reg_D105.IND_NAT_FRT.Trim & "|")
                    VarLinha.Append(reg_D105.VL_ITEM.Trim & "|")
                    VarLinha.Append(reg_D105.CST_COFINS.Trim & "|")
                    VarLinha.Append(reg_D105.NAT_BC_CRED.Trim & "|")
                    VarLinha.Append(reg_D105.VL_BC_COFINS.Trim & "|")
                    VarLinha.Append(reg_D105.ALIQ_COFINS.Trim & "|")
                    VarLinha.Append(reg_D105.VL_COFINS.Trim & "|")
                    VarLinha.Append(reg_D105.COD_CTA.Trim & "|" & Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(VarLinha)
                    VarLinha.Remove(0, VarLinha.Length)

                    Rows = RsTemp.Select("REG_BLC ='" & reg_D105.REG.Trim & "'")
                    If Rows.Length = 0 Then
                        NewRow = RsTemp.NewRow
                        NewRow("Reg") = "9900"
                        NewRow("REG_BLC") = reg_D105.REG.Trim
                        NewRow("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(NewRow)
                    Else
                        Rows(0)("QTD_REG_BLC") += 1
                    End If

                    ContadorRegistroD += 1

                Next
            Next

            ' The D500 documents of a branch are written only after all of its D100 documents,
            ' again selected by the text form of the branch's COD_FILIAL.
            For Each reg_D500 As RegD500 In _moEPCD.D500.Where(Function(a) a.COD_FILIAL = CStr(varcodfil))
                VarLinha.Append("|" & reg_D500.REG.Trim & "|")
                VarLinha.Append(reg_D500.IND_OPER.Trim & "|")
                VarLinha.Append(reg_D500.IND_EMIT.Trim & "|")
                VarLinha.Append(reg_D500.COD_PART.Trim & "|")
                VarLinha.Append(reg_D500.COD_MOD.Trim & "|")
                VarLinha.Append(reg_D500.COD_SIT.Trim & "|")
                VarLinha.Append(reg_D500.SER.Trim & "|")
                VarLinha.Append(reg_D500.SUBSER.Trim & "|")
                VarLinha.Append(reg_D500.NUM_DOC.Trim & "|")
                VarLinha.Append(reg_D500.DT_DOC.Trim & "|")
                VarLinha.Append(reg_D500.DT_A_P.Trim & "|")
                VarLinha.Append(reg_D500.VL_DOC.Trim & "|")
                VarLinha.Append(reg_D500.VL_DESC.Trim & "|")
                VarLinha.Append(reg_D500.VL_SERV.Trim & "|")
                VarLinha.Append(reg_D500.VL_SERV_NT.Trim & "|")
                VarLinha.Append(reg_D500.VL_TERC.Trim & "|")
                VarLinha.Append(reg_D500.VL_DA.Trim & "|")
                VarLinha.Append(reg_D500.VL_BC_ICMS.Trim & "|")
                VarLinha.Append(reg_D500.VL_ICMS.Trim & "|")
                VarLinha.Append(reg_D500.COD_INF.Trim & "|")
                VarLinha.Append(reg_D500.VL_PIS.Trim & "|")
                VarLinha.Append(reg_D500.VL_COFINS.Trim & "|")
                VarLinha.Append(reg_D500.CHV_NFE.Trim & "|" & Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(VarLinha)
                VarLinha.Remove(0, VarLinha.Length)

                ' The D500 count row follows the same add-or-increment rule as D100. Here
                ' ContadorRegistroD is raised after the table update rather than before, which
                ' changes no result.
                Rows = RsTemp.Select("REG_BLC ='" & reg_D500.REG.Trim & "'")
                If Rows.Length = 0 Then
                    NewRow = RsTemp.NewRow
                    NewRow("Reg") = "9900"
                    NewRow("REG_BLC") = reg_D500.REG.Trim
                    NewRow("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(NewRow)
                Else
                    Rows(0)("QTD_REG_BLC") += 1
                End If

                ContadorRegistroD += 1

                ' Unlike D101, the D501 line puts CST_PIS before VL_ITEM, so the column order of
                ' each record type is set only by the order of its Append calls.
                For Each Reg_D501 As RegD501 In reg_D500.D501
                    VarLinha.Append("|" & Reg_D501.REG.Trim & "|")
                    VarLinha.Append(Reg_D501.CST_PIS.Trim & "|")
                    VarLinha.Append(Reg_D501.VL_ITEM.Trim & "|")
                    VarLinha.Append(Reg_D501.NAT_BC_CRED.Trim & "|")
                    VarLinha.Append(Reg_D501.VL_BC_PIS.Trim & "|")
                    VarLinha.Append(Reg_D501.ALIQ_PIS.Trim & "|")
                    VarLinha.Append(Reg_D501.VL_PIS.Trim & "|")
                    VarLinha.Append(Reg_D501.COD_CTA.Trim & "|" & Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(VarLinha)
                    VarLinha.Remove(0, VarLinha.Length)

                    Rows = RsTemp.Select("REG_BLC ='" & Reg_D501.REG.Trim & "'")
                    If Rows.Length = 0 Then
                        NewRow = RsTemp.NewRow
                        NewRow("Reg") = "9900"
                        NewRow("REG_BLC") = Reg_D501.REG.Trim
                        NewRow("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(NewRow)
                    Else
                        Rows(0)("QTD_REG_BLC") += 1
                    End If

                    ContadorRegistroD += 1

                Next
                ' D505 mirrors D501 with the COFINS fields and is written after all D501 lines of
                ' the same D500.
                For Each Reg_D505 As RegD505 In reg_D500.D505
                    VarLinha.Append("|" & Reg_D505.REG.Trim & "|")
                    VarLinha.Append(Reg_D505.CST_COFINS.Trim & "|")
                    VarLinha.Append(Reg_D505.VL_ITEM.Trim & "|")
                    VarLinha.Append(Reg_D505.NAT_BC_CRED.Trim & "|")
                    VarLinha.Append(Reg_D505.VL_BC_COFINS.Trim & "|")
                    VarLinha.Append(Reg_D505.ALIQ_COFINS.Trim & "|")
                    VarLinha.Append(Reg_D505.VL_COFINS.Trim & "|")
                    VarLinha.Append(Reg_D505.COD_CTA.Trim & "|" & Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(VarLinha)
                    VarLinha.Remove(0, VarLinha.Length)

                    Rows = RsTemp.Select("REG_BLC ='" & Reg_D505.REG.Trim & "'")
                    If Rows.Length = 0 Then
                        NewRow = RsTemp.NewRow
                        NewRow("Reg") = "9900"
                        NewRow("REG_BLC") = Reg_D505.REG.Trim
                        NewRow("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(NewRow)
                    Else
                        Rows(0)("QTD_REG_BLC") += 1
                    End If

                    ContadorRegistroD += 1

                Next
            Next


        Next

        If _moEPCD.D990 IsNot Nothing Then
            ' The counter is raised before it is written, so the D990 total includes the D990 line
            ' itself. Starting from zero, a block with D001, one D010 and two D100 documents with
            ' one D101 each gives 1 + 1 + 2 + 2 = 6 before this line, and then "|D990|7|".
            ContadorRegistroD += 1
            VarLinha.Append("|" & _moEPCD.D990.REG.Trim & "|")
            VarLinha.Append(ContadorRegistroD.ToString & "|" & Environment.NewLine)
            arquivo.Flush()
            arquivo.Write(VarLinha)
            VarLinha.Remove(0, VarLinha.Length)

            ' As with D001, the D990 row is added with a count of 1 only when missing, so it
            ' records that the closing line exists rather than tallying repeats.
            Rows = RsTemp.Select("REG_BLC ='" & _moEPCD.D990.REG.Trim & "'")
            If Rows.Length = 0 Then
                NewRow = RsTemp.NewRow
                NewRow("Reg") = "9900"
                NewRow("REG_BLC") = _moEPCD.D990.REG.Trim
                NewRow("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(NewRow)
            End If

        End If

    End Sub

#End Region
End Class
