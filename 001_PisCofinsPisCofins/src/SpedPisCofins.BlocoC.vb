' Writes block C of the pipe-delimited SPED PIS/COFINS text file from the register tree held in
' _moEPCD, one record per line in the form |REG|field|...|field|. Each record is built in one
' shared StringBuilder, handed to the writer arquivo and then cleared. Each record is also counted
' twice: in ContadorRegistroC, which C990 prints as the block's line total, and in a "9900" tally
' row of RsTemp keyed by REG_BLC. The order of writes is fixed: C001, then each C010 with its
' filtered C100 tree, the unfiltered groups under the first C010, then C860 and C870, and C990
' last because it reports the finished counter. FilterC carries the current branch, document and
' C400 keys that the Where predicates filter on, so each key is assigned before the loop that
' filters on it.
Imports PisCofins.PisCofins.Registros
Imports PisCofins.PisCofins.Util
Imports PisCofins.PisCofins.ClasseDAC
Imports System.Text

Partial Public Class SpedPisCofins

    ''' <summary>
    ''' Walks _moEPCD top-down and writes each record as it is reached, so the file's line order is
    ''' the nesting order of the tree. Of the optional arguments, QtdeFiliais_C, QtdeRegC491 and
    ''' QtdeRegC495 are copied into tally rows and CodigoVersao chooses the C500 layout. Because
    ''' ContadorRegistroC and RsTemp are not local, their values on entry feed into the totals this
    ''' call writes.
    ''' </summary>
    Public Sub GerarArquivoTexto_Bloco_C(ByVal _moEPCD As Escrituracao_PisCofins_Digital, Optional ByVal StrFilial As String = "", Optional ByVal FinalArquivo As Integer = 0, Optional ByVal QtdeFiliais_C As Integer = 0, Optional ByVal QtdeReg150 As Long = 0, Optional ByVal QtdeReg200 As Long = 0, Optional ByVal QtdeReg400 As Long = 0, Optional ByVal QtdeFiliais_A As Integer = 0,
                                                  Optional ByVal QtdeRegC491 As Long = 0, Optional ByVal QtdeRegC495 As Long = 0, Optional ByVal CodigoVersao As Integer = 0)
        ' drow receives each DataTable.Select result and is reused by every lookup in the method.
        ' It is an empty array when no tally row exists yet for a register code, and otherwise its
        ' first element is the row that gets updated.
        Dim drow As DataRow()
        ' nRow is reused for every new tally row, and each one is filled in and added to RsTemp
        ' right after it is created.
        Dim nRow As DataRow
        ' One builder is reused for every record. Each record's text must be complete before
        ' arquivo.Write receives it, and the builder must be emptied afterwards, or the next
        ' record would follow the previous one on the same output line.
        Dim StrLine As New StringBuilder
        Dim Data_Fim As String = ""

        Data_Fim = FRM_PISCOFINS.MSK_DT_FIM.Text
        ' C001 is written only when present. When it is Nothing, the block has no opening line, no
        ' C001 tally row and no count of 1 for it in ContadorRegistroC.
        If Not (_moEPCD.C001 Is Nothing) Then
            With _moEPCD
                ' REG is trimmed and wrapped in pipes, so a C001 whose IND_MOV is "0" comes out as
                ' |C001|0| followed by Environment.NewLine. Every other record below is built the
                ' same way, with a closing pipe after its last field.
                StrLine.Append("|" & .C001.REG.Trim & "|")
                StrLine.Append(.C001.IND_MOV & "|" & System.Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(StrLine)
                StrLine.Remove(0, StrLine.Length)
                ' DataTable.Select takes the filter expression REG_BLC ='C001' here. Each later
                ' lookup uses the same shape with that record's own trimmed REG.
                drow = RsTemp.Select("REG_BLC ='" & .C001.REG.Trim & "'")
                ' The C001 tally row is created with 1 only when missing and never incremented. A
                ' second call that also writes C001 leaves the row at 1.
                If drow.Length = 0 Then
                    nRow = RsTemp.NewRow
                    nRow.Item("Reg") = "9900"
                    nRow.Item("REG_BLC") = .C001.REG.Trim
                    nRow.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(nRow)
                End If
                ' This counts the C001 line itself toward the total that C990 prints.
                ContadorRegistroC += 1
            End With
        End If
        With _moEPCD
            ' Everything from here to the count at the end of this loop runs once per branch, in
            ' the order of .C010, but for the unfiltered groups written under the first one.
            For Each RegC010 In .C010
                ' This assignment has to come before the Where on .C100, because the predicate is
                ' evaluated only while that loop enumerates. The branch code in effect at that
                ' time is what decides which C100 records belong to this C010.
                FilterC.IDFILIAL = RegC010.COD_FILIAL
                ' The C010 line is written before any of its children. It is added to
                ' ContadorRegistroC at the end of its iteration, after the whole branch, and not
                ' here.
                StrLine.Append("|" & RegC010.REG.Trim & "|")
                StrLine.Append(RegC010.CNPJ.Trim & "|")
                StrLine.Append(RegC010.IND_ESCRI & "|" & System.Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(StrLine)
                StrLine.Remove(0, StrLine.Length)
                drow = RsTemp.Select("REG_BLC ='" & RegC010.REG.Trim & "'")
                ' The C010 tally is set from QtdeFiliais_C once, when the row is missing, and is
                ' never incremented. With QtdeFiliais_C = 3 the row stays at 3 however many C010
                ' lines this or later calls write, because later passes find the row and skip this
                ' block.
                If drow.Length = 0 Then
                    nRow = RsTemp.NewRow
                    nRow.Item("Reg") = "9900"
                    nRow.Item("REG_BLC") = "C010"
                    nRow.Item("QTD_REG_BLC") = QtdeFiliais_C
                    RsTemp.Rows.Add(nRow)
                End If
                ' Where is lazy, so VerificaCOD_FILIAL runs record by record as this loop
                ' advances. FilterC.CodNf is changed inside the body while that enumeration is
                ' still open. .C100 must not be Nothing, since For Each over Nothing throws.
                For Each RegC100 In .C100.Where(AddressOf FilterC.VerificaCOD_FILIAL)
                    ' C100 fields are written in a fixed layout order. Each field passed through
                    ' .Trim must be non-Nothing, or Trim throws. The last field, VL_COFINS_ST, is
                    ' joined with & instead, where Nothing becomes an empty string and surrounding
                    ' spaces are kept.
                    StrLine.Append("|" & RegC100.REG.Trim & "|")
                    StrLine.Append(RegC100.IND_OPER.Trim & "|")
                    StrLine.Append(RegC100.IND_EMIT.Trim & "|")
                    StrLine.Append(RegC100.COD_PART.Trim & "|")
                    StrLine.Append(RegC100.COD_MOD.Trim & "|")
                    StrLine.Append(RegC100.COD_SIT.Trim & "|")
                    StrLine.Append(RegC100.SER.Trim & "|")
                    StrLine.Append(RegC100.NUM_DOC.Trim & "|")
                    StrLine.Append(RegC100.CHV_NFE.Trim & "|")
                    StrLine.Append(RegC100.DT_DOC.Trim & "|")
                    StrLine.Append(RegC100.DT_E_S.Trim & "|")
                    StrLine.Append(RegC100.VL_DOC.Trim & "|")
                    StrLine.Append(RegC100.IND_PGTO.Trim & "|")
                    StrLine.Append(RegC100.VL_DESC.Trim & "|")
                    StrLine.Append(RegC100.VL_ABAT_NT.Trim & "|")
                    StrLine.Append(RegC100.VL_MERC.Trim & "|")
                    StrLine.Append(RegC100.IND_FRT.Trim & "|")
                    StrLine.Append(RegC100.VL_FRT.Trim & "|")
                    StrLine.Append(RegC100.VL_SEG.Trim & "|")
                    StrLine.Append(RegC100.VL_OUT_DA.Trim & "|")
                    StrLine.Append(RegC100.VL_BC_ICMS.Trim & "|")
                    StrLine.Append(RegC100.VL_ICMS.Trim & "|")
                    StrLine.Append(RegC100.VL_BC_ICMS_ST.Trim & "|")
                    StrLine.Append(RegC100.VL_ICMS_ST.Trim & "|")
                    StrLine.Append(RegC100.VL_IPI.Trim & "|")
                    StrLine.Append(RegC100.VL_PIS.Trim & "|")
                    StrLine.Append(RegC100.VL_COFINS.Trim & "|")
                    StrLine.Append(RegC100.VL_PIS_ST.Trim & "|")
                    StrLine.Append(RegC100.VL_COFINS_ST & "|" & System.Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ' This counts the C100 line. Its children are counted one by one in their own
                    ' loops, so a C100 with two C170 and no C110 or C175 adds 3 to
                    ' ContadorRegistroC.
                    ContadorRegistroC += 1
                    ' The tally follows a create-or-increment pattern that the later groups reuse.
                    ' The first C100 finds no row and creates it with 1, and each later C100 adds
                    ' 1, so three C100 records leave 3. The row stays in RsTemp after the call, so
                    ' later calls keep adding to it.
                    drow = RsTemp.Select("REG_BLC ='" & RegC100.REG.Trim & "'")
                    If drow.Length = 0 Then
                        nRow = RsTemp.NewRow
                        nRow.Item("Reg") = "9900"
                        nRow.Item("REG_BLC") = RegC100.REG.Trim
                        ' The form writes block C one branch at a time, so each C100 written adds
                        ' one to the count of the file.
                        nRow.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(nRow)
                    Else
                        drow(0).Item("QTD_REG_BLC") += 1
                    End If
                    ' The current document's key is stored before the C110, C175 and C170 loops,
                    ' whose predicates are evaluated during enumeration and filter by this
                    ' document. It is overwritten for each C100 in turn.
                    FilterC.CodNf = RegC100.CodNf
                    ' C110 records are written first among a C100's children. TXT_COMPL is the
                    ' untrimmed last field of the line.
                    For Each Reg110 In RegC100.C110.Where(AddressOf FilterC.VerificaNota)
                        StrLine.Append("|" & Reg110.REG.Trim & "|")
                        StrLine.Append(Reg110.COD_INF.Trim & "|")
                        StrLine.Append(Reg110.TXT_COMPL & "|" & System.Environment.NewLine)
                        arquivo.Flush()
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        drow = RsTemp.Select("REG_BLC ='" & Reg110.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = Reg110.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                    Next
                    ' The Count check reads C175 directly, so C175 must not be Nothing even when
                    ' empty. When it is empty the filtered loop is skipped. All C175 lines of a
                    ' document are written before its C170 lines.
                    If RegC100.C175.Count > 0 Then
                        ' Like C110, C175 records are filtered by VerificaNota against the CodNf
                        ' assigned above, so only the current document's C175 entries are written.
                        For Each Reg175 In RegC100.C175.Where(AddressOf FilterC.VerificaNota)
                            StrLine.Append("|" & Reg175.REG.Trim & "|")
                            StrLine.Append(Reg175.CFOP.Trim & "|")
                            StrLine.Append(Reg175.VL_OPR.Trim & "|")
                            StrLine.Append(Reg175.VL_DESC.Trim & "|")
                            StrLine.Append(Reg175.CST_PIS.Trim & "|")
                            StrLine.Append(Reg175.VL_BC_PIS.Trim & "|")
                            StrLine.Append(Reg175.ALIQ_PIS.Trim & "|")
                            StrLine.Append(Reg175.QUANT_BC_PIS.Trim & "|")
                            StrLine.Append(Reg175.ALIQ_PIS_QUANT.Trim & "|")
                            StrLine.Append(Reg175.VL_PIS.Trim & "|")

                            StrLine.Append(Reg175.CST_COFINS.Trim & "|")
                            StrLine.Append(Reg175.VL_BC_COFINS.Trim & "|")
                            StrLine.Append(Reg175.ALIQ_COFINS.Trim & "|")
                            StrLine.Append(Reg175.QUANT_BC_COFINS.Trim & "|")
                            StrLine.Append(Reg175.ALIQ_COFINS_QUANT.Trim & "|")
                            StrLine.Append(Reg175.VL_COFINS.Trim & "|")

                            StrLine.Append(Reg175.COD_CTA.Trim & "|")
                            StrLine.Append(Reg175.INFO_COMPL.Trim & "|" & System.Environment.NewLine)
                            arquivo.Flush()
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & Reg175.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = Reg175.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                    End If
                    ' C170 uses a different predicate, VerificaNota_Item_Seq, from the one that
                    ' filters C110 and C175. Any selection it applies beyond the current CodNf
                    ' comes from FilterC.
                    For Each Reg170 In RegC100.C170.Where(AddressOf FilterC.VerificaNota_Item_Seq)
                        StrLine.Append("|" & Reg170.REG.Trim & "|")
                        StrLine.Append(Reg170.NUM_ITEM.Trim & "|")
                        StrLine.Append(Reg170.COD_ITEM.Trim & "|")
                        StrLine.Append(Reg170.DESCR_COMPL.Trim & "|")
                        StrLine.Append(Reg170.QTD.Trim & "|")
                        StrLine.Append(Reg170.UNID.Trim & "|")
                        StrLine.Append(Reg170.VL_ITEM.Trim & "|")
                        StrLine.Append(Reg170.VL_DESC.Trim & "|")
                        StrLine.Append(Reg170.IND_MOV.Trim & "|")
                        StrLine.Append(Reg170.CST_ICMS.Trim & "|")
                        StrLine.Append(Reg170.CFOP.Trim & "|")
                        StrLine.Append(Reg170.COD_NAT.Trim & "|")
                        StrLine.Append(Reg170.VL_BC_ICMS.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_ICMS.Trim & "|")
                        StrLine.Append(Reg170.VL_ICMS.Trim & "|")
                        StrLine.Append(Reg170.VL_BC_ICMS_ST.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_ST.Trim & "|")
                        StrLine.Append(Reg170.VL_ICMS_ST.Trim & "|")
                        StrLine.Append(Reg170.IND_APUR.Trim & "|")
                        StrLine.Append(Reg170.CST_IPI.Trim & "|")
                        StrLine.Append(Reg170.COD_ENQ.Trim & "|")
                        StrLine.Append(Reg170.VL_BC_IPI.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_IPI.Trim & "|")
                        StrLine.Append(Reg170.VL_IPI.Trim & "|")
                        StrLine.Append(Reg170.CST_PIS.Trim & "|")
                        StrLine.Append(Reg170.VL_BC_PIS.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_PIS.Trim & "|")
                        StrLine.Append(Reg170.QUANT_BC_PIS.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_PIS_QUANT.Trim & "|")
                        StrLine.Append(Reg170.VL_PIS.Trim & "|")

                        StrLine.Append(Reg170.CST_COFINS.Trim & "|")
                        StrLine.Append(Reg170.VL_BC_COFINS.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_COFINS.Trim & "|")
                        StrLine.Append(Reg170.QUANT_BC_COFINS.Trim & "|")
                        StrLine.Append(Reg170.ALIQ_COFINS_QUANT.Trim & "|")
                        StrLine.Append(Reg170.VL_COFINS.Trim & "|")

                        ' COD_CTA closes the C170 line. It is joined with & instead of Trim, so a
                        ' Nothing value becomes an empty last field.
                        StrLine.Append(Reg170.COD_CTA & "|" & System.Environment.NewLine)
                        arquivo.Flush()
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)

                        ' Each C170 line adds 1 to the C170 tally. Five items across the documents
                        ' of a branch add 5 on top of whatever earlier calls left in the row.
                        drow = RsTemp.Select("REG_BLC ='" & Reg170.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = Reg170.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                    Next
                Next
                ' Unlike C100, the groups from here to the end of the branch loop read _moEPCD
                ' directly and apply no branch filter. That covers C180 and C190, the C380 to
                ' C609 singletons, and the C400, C490 and C500 groups. They are written once a
                ' call, under its first C010 (the form passes one C010 a call).
                If RegC010 Is .C010.First Then
                'REGISTRO 180
                If Not (_moEPCD.C180 Is Nothing) Then
                    ' C180 comes from the document root without any branch predicate. Each C180
                    ' line is followed by all its C181 lines and then all its C185 lines, so a
                    ' C180 with two C181 and one C185 gives four lines and adds 4 to the counter.
                    For Each Reg180 In _moEPCD.C180
                        StrLine.Append("|" & Reg180.REG.Trim & "|")
                        StrLine.Append(Reg180.COD_MOD.Trim & "|")
                        StrLine.Append(Reg180.DT_DOC_INI.Trim & "|")
                        StrLine.Append(Reg180.DT_DOC_FIN.Trim & "|")
                        StrLine.Append(Reg180.COD_ITEM.Trim & "|")
                        StrLine.Append(Reg180.COD_NCM.Trim & "|")
                        StrLine.Append(Reg180.EX_IPI.Trim & "|")
                        ' TotItem is the last field and is joined with & without Trim, so any
                        ' value type converts to its string form, and Nothing becomes an empty
                        ' field.
                        StrLine.Append(Reg180.TotItem & "|" & System.Environment.NewLine)
                        arquivo.Flush()
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        drow = RsTemp.Select("REG_BLC ='" & Reg180.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = Reg180.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                        ' C181 children are written unfiltered. C181 must not be Nothing, and
                        ' VL_ITEM is appended with & while the other fields go through Trim.
                        For Each Reg181 In Reg180.C181
                            StrLine.Append("|" & Reg181.REG.Trim & "|")
                            StrLine.Append(Reg181.CST_PIS.Trim & "|")
                            StrLine.Append(Reg181.CFOP.Trim & "|")
                            StrLine.Append(Reg181.VL_ITEM & "|")
                            StrLine.Append(Reg181.VL_DESC.Trim & "|")
                            StrLine.Append(Reg181.VL_BC_PIS.Trim & "|")
                            StrLine.Append(Reg181.ALIQ_PIS.Trim & "|")
                            StrLine.Append(Reg181.QUANT_BC_PIS.Trim & "|")
                            StrLine.Append(Reg181.ALIQ_PIS_QUANT.Trim & "|")
                            StrLine.Append(Reg181.VL_PIS.Trim & "|")
                            StrLine.Append(Reg181.COD_CTA.Trim & "|" & System.Environment.NewLine)
                            arquivo.Flush()
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & Reg181.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = Reg181.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                        ' C185 mirrors C181 with COFINS fields in place of PIS fields. It runs
                        ' after the C181 loop of the same C180, so the two sets of lines never
                        ' interleave.
                        For Each Reg185 In Reg180.C185
                            StrLine.Append("|" & Reg185.REG.Trim & "|")
                            StrLine.Append(Reg185.CST_COFINS.Trim & "|")
                            StrLine.Append(Reg185.CFOP.Trim & "|")
                            StrLine.Append(Reg185.VL_ITEM & "|")
                            StrLine.Append(Reg185.VL_DESC.Trim & "|")
                            StrLine.Append(Reg185.VL_BC_COFINS.Trim & "|")
                            StrLine.Append(Reg185.ALIQ_COFINS.Trim & "|")
                            StrLine.Append(Reg185.QUANT_BC_COFINS.Trim & "|")
                            StrLine.Append(Reg185.ALIQ_COFINS_QUANT.Trim & "|")
                            StrLine.Append(Reg185.VL_COFINS.Trim & "|")
                            StrLine.Append(Reg185.COD_CTA.Trim & "|" & System.Environment.NewLine)
                            arquivo.Flush()
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & Reg185.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = Reg185.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                    Next
                End If
                If Not (_moEPCD.C190 Is Nothing) Then
                    ' C190 follows the same shape as C180. Each C190 line comes before its C191
                    ' lines, which come before its C195 lines, and all of them are written
                    ' unfiltered from the root collection.
                    For Each Reg190 In _moEPCD.C190
                        StrLine.Append("|" & Reg190.REG.Trim & "|")
                        StrLine.Append(Reg190.COD_MOD.Trim & "|")
                        StrLine.Append(Reg190.DT_REF_INI.Trim & "|")
                        StrLine.Append(Reg190.DT_REF_FIN.Trim & "|")
                        StrLine.Append(Reg190.COD_ITEM.Trim & "|")
                        StrLine.Append(Reg190.COD_NCM.Trim & "|")
                        StrLine.Append(Reg190.EX_IPI.Trim & "|")
                        StrLine.Append(Reg190.TotItem & "|" & System.Environment.NewLine)
                        arquivo.Flush()
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        drow = RsTemp.Select("REG_BLC ='" & Reg190.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = Reg190.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                        ' C191 adds CNPJ_CPF_PART as the first field after REG. It is otherwise
                        ' laid out like C181, including the untrimmed VL_ITEM.
                        For Each Reg191 In Reg190.C191
                            StrLine.Append("|" & Reg191.REG.Trim & "|")
                            StrLine.Append(Reg191.CNPJ_CPF_PART.Trim & "|")
                            StrLine.Append(Reg191.CST_PIS.Trim & "|")
                            StrLine.Append(Reg191.CFOP.Trim & "|")
                            StrLine.Append(Reg191.VL_ITEM & "|")
                            StrLine.Append(Reg191.VL_DESC.Trim & "|")
                            StrLine.Append(Reg191.VL_BC_PIS.Trim & "|")
                            StrLine.Append(Reg191.ALIQ_PIS.Trim & "|")
                            StrLine.Append(Reg191.QUANT_BC_PIS.Trim & "|")
                            StrLine.Append(Reg191.ALIQ_PIS_QUANT.Trim & "|")
                            StrLine.Append(Reg191.VL_PIS.Trim & "|")
                            StrLine.Append(Reg191.COD_CTA.Trim & "|" & System.Environment.NewLine)
                            arquivo.Flush()
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & Reg191.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = Reg191.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                        ' C195 is the COFINS counterpart of C191. It runs only after every C191 of
                        ' the same C190 has been written.
                        For Each Reg195 In Reg190.C195
                            StrLine.Append("|" & Reg195.REG.Trim & "|")
                            StrLine.Append(Reg195.CNPJ_CPF_PART.Trim & "|")
                            StrLine.Append(Reg195.CST_COFINS.Trim & "|")
                            StrLine.Append(Reg195.CFOP.Trim & "|")
                            StrLine.Append(Reg195.VL_ITEM & "|")
                            StrLine.Append(Reg195.VL_DESC.Trim & "|")
                            StrLine.Append(Reg195.VL_BC_COFINS.Trim & "|")
                            StrLine.Append(Reg195.ALIQ_COFINS.Trim & "|")
                            StrLine.Append(Reg195.QUANT_BC_COFINS.Trim & "|")
                            StrLine.Append(Reg195.ALIQ_COFINS_QUANT.Trim & "|")
                            StrLine.Append(Reg195.VL_COFINS.Trim & "|")
                            StrLine.Append(Reg195.COD_CTA.Trim & "|" & System.Environment.NewLine)
                            arquivo.Flush()
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & Reg195.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = Reg195.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                    Next

                End If
                ' C380, C381, C385, C395, C396, C600, C601, C605 and C609 are single objects, each
                ' written once when present, counted in ContadorRegistroC and in their 9900 rows.
                If Not (_moEPCD.C380 Is Nothing) Then
                    ' C380 is a single object, so at most one C380 line is written per call.
                    StrLine.Append("|" & _moEPCD.C380.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C380.COD_MOD.Trim & "|")
                    StrLine.Append(_moEPCD.C380.DT_DOC_INI.Trim & "|")
                    StrLine.Append(_moEPCD.C380.DT_DOC_FIN.Trim & "|")
                    StrLine.Append(_moEPCD.C380.NUM_DOC_INI.Trim & "|")
                    StrLine.Append(_moEPCD.C380.NUM_DOC_FIN.Trim & "|")
                    StrLine.Append(_moEPCD.C380.VL_DOC.Trim & "|")
                    StrLine.Append(_moEPCD.C380.VL_DOC_CANC & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    ' Unlike most groups, this tally goes through SomaRegistro9900 with the
                    ' register code instead of the inline Select and NewRow block.
                    SomaRegistro9900(_moEPCD.C380.REG)

                End If
                'REGISTRO 381
                If Not (_moEPCD.C381 Is Nothing) Then
                    ' C381 is written only when its own object exists, independently of whether
                    ' C380 was present.
                    StrLine.Append("|" & _moEPCD.C381.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C381.CST_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C381.COD_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C381.VL_ITEM.Trim & "|")

                    StrLine.Append(_moEPCD.C381.VL_BC_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C381.ALIQ_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C381.QUANT_BC_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C381.ALIQ_PIS_QUANT.Trim & "|")
                    StrLine.Append(_moEPCD.C381.VL_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C381.COD_CTA & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C381.REG)
                End If
                'REGISTRO 385
                If Not (_moEPCD.C385 Is Nothing) Then
                    ' C385 follows the C381 shape with COFINS fields in place of PIS fields, and
                    ' is written right after C381 when both exist.
                    StrLine.Append("|" & _moEPCD.C385.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C385.CST_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C385.COD_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C385.VL_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C385.VL_BC_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C385.ALIQ_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C385.QUANT_BC_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C385.ALIQ_COFINS_QUANT.Trim & "|")
                    StrLine.Append(_moEPCD.C385.VL_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C385.COD_CTA & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C385.REG)
                End If
                'REGISTRO 395
                If Not (_moEPCD.C395 Is Nothing) Then
                    ' C395 is a single document header here. It is written before C396 and
                    ' independently of it.
                    StrLine.Append("|" & _moEPCD.C395.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C395.COD_MOD.Trim & "|")
                    StrLine.Append(_moEPCD.C395.COD_PART.Trim & "|")
                    StrLine.Append(_moEPCD.C395.SER.Trim & "|")
                    StrLine.Append(_moEPCD.C395.SUB_SER.Trim & "|")
                    StrLine.Append(_moEPCD.C395.NUM_DOC.Trim & "|")
                    StrLine.Append(_moEPCD.C395.DT_DOC.Trim & "|")
                    StrLine.Append(_moEPCD.C395.VL_DOC & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C395.REG)
                End If
                'REGISTRO 396
                If Not (_moEPCD.C396 Is Nothing) Then
                    ' C396 carries both PIS and COFINS fields on one line, with PIS first, plus
                    ' NAT_BC_CRED before them.
                    StrLine.Append("|" & _moEPCD.C396.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C396.COD_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C396.VL_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C396.VL_DESC.Trim & "|")
                    StrLine.Append(_moEPCD.C396.NAT_BC_CRED.Trim & "|")
                    StrLine.Append(_moEPCD.C396.CST_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.VL_BC_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.ALIQ_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.VL_PIS.Trim & "|")

                    StrLine.Append(_moEPCD.C396.CST_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.VL_BC_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.ALIQ_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.VL_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C396.COD_CTA & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C396.REG)
                End If
                'REGISTROS 400, 405, 481 E 485
                If Not IsNothing(_moEPCD.C400) Then
                    ' For each C400, its COD_ID is stored in FilterC before its C405 children are
                    ' enumerated, so VerificaC400 is evaluated against the current C400. The value
                    ' is overwritten by the next C400.
                    For Each RegC400 In _moEPCD.C400
                        FilterC.IDFILIALC400 = RegC400.COD_ID
                        StrLine.Append("|" & RegC400.REG.Trim & "|")
                        StrLine.Append(RegC400.COD_MOD.Trim & "|")
                        StrLine.Append(RegC400.ECF_MOD.Trim & "|")
                        StrLine.Append(RegC400.ECF_FAB.Trim & "|")
                        StrLine.Append(RegC400.ECF_CX & "|" & System.Environment.NewLine)
                        arquivo.Flush()
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        drow = RsTemp.Select("REG_BLC ='" & RegC400.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = RegC400.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1

                        ' The C405 lines of one C400 come right after that C400's line. Each C405
                        ' is followed by its C481 lines and then its C485 lines.
                        For Each RegC405 In RegC400.C405.Where(AddressOf FilterC.VerificaC400)

                            StrLine.Append("|" & RegC405.REG.Trim & "|")
                            StrLine.Append(RegC405.DT_DOC.Trim & "|")
                            StrLine.Append(RegC405.CRO.Trim & "|")
                            StrLine.Append(RegC405.CRZ.Trim & "|")
                            StrLine.Append(RegC405.NUM_COO_FIN.Trim & "|")
                            StrLine.Append(RegC405.GT_FIN.Trim & "|")
                            StrLine.Append(RegC405.VL_BRT & "|" & System.Environment.NewLine)
                            arquivo.Flush()
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & RegC405.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = RegC405.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                            ' All C481 lines of a C405 are written before any of its C485 lines.
                            ' Both children lists are filtered by VerificaC405 on the FilterC
                            ' state at the time they are enumerated.
                            For Each RegC481 In RegC405.C481.Where(AddressOf FilterC.VerificaC405)
                                StrLine.Append("|" & RegC481.REG.Trim & "|")
                                StrLine.Append(RegC481.CST_PIS.Trim & "|")
                                StrLine.Append(RegC481.VL_ITEM.Trim & "|")
                                StrLine.Append(RegC481.VL_BC_PIS.Trim & "|")
                                StrLine.Append(RegC481.ALIQ_PIS.Trim & "|")
                                StrLine.Append(RegC481.QUANT_BC_PIS.Trim & "|")
                                StrLine.Append(RegC481.ALIQ_PIS_QUANT.Trim & "|")
                                StrLine.Append(RegC481.VL_PIS.Trim & "|")
                                StrLine.Append(RegC481.COD_ITEM.Trim & "|")
                                StrLine.Append(RegC481.COD_CTA & "|" & System.Environment.NewLine)
                                arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                                arquivo.Write(StrLine)
                                StrLine.Remove(0, StrLine.Length)
                                drow = RsTemp.Select("REG_BLC ='" & RegC481.REG.Trim & "'")
                                If drow.Length = 0 Then
                                    nRow = RsTemp.NewRow
                                    nRow.Item("Reg") = "9900"
                                    nRow.Item("REG_BLC") = RegC481.REG.Trim
                                    nRow.Item("QTD_REG_BLC") = 1
                                    RsTemp.Rows.Add(nRow)
                                Else
                                    drow(0).Item("QTD_REG_BLC") += 1
                                End If
                                ContadorRegistroC += 1
                            Next
                            ' C485 records are the COFINS counterpart of C481. They are written
                            ' and tallied the same way, one line and one increment each.
                            For Each RegC485 In RegC405.C485.Where(AddressOf FilterC.VerificaC405)
                                StrLine.Append("|" & RegC485.REG.Trim & "|")
                                StrLine.Append(RegC485.CST_COFINS.Trim & "|")
                                StrLine.Append(RegC485.VL_ITEM.Trim & "|")
                                StrLine.Append(RegC485.VL_BC_COFINS.Trim & "|")
                                StrLine.Append(RegC485.ALIQ_COFINS.Trim & "|")
                                StrLine.Append(RegC485.QUANT_BC_COFINS.Trim & "|")
                                StrLine.Append(RegC485.ALIQ_COFINS_QUANT.Trim & "|")
                                StrLine.Append(RegC485.VL_COFINS.Trim & "|")
                                StrLine.Append(RegC485.COD_ITEM.Trim & "|")
                                StrLine.Append(RegC485.COD_CTA & "|" & System.Environment.NewLine)
                                arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                                arquivo.Write(StrLine)
                                StrLine.Remove(0, StrLine.Length)
                                drow = RsTemp.Select("REG_BLC ='" & RegC485.REG.Trim & "'")
                                If drow.Length = 0 Then
                                    nRow = RsTemp.NewRow
                                    nRow.Item("Reg") = "9900"
                                    nRow.Item("REG_BLC") = RegC485.REG.Trim
                                    nRow.Item("QTD_REG_BLC") = 1
                                    RsTemp.Rows.Add(nRow)
                                Else
                                    drow(0).Item("QTD_REG_BLC") += 1
                                End If
                                ContadorRegistroC += 1
                            Next
                        Next
                    Next
                End If
                ' C490 is a single object. Its tally uses the create-or-increment lookup, so
                ' repeated calls with C490 present keep adding to the same row.
                If Not (_moEPCD.C490 Is Nothing) Then
                    StrLine.Append("|" & _moEPCD.C490.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C490.DT_DOC_INI.Trim & "|")
                    StrLine.Append(_moEPCD.C490.DT_DOC_FIN.Trim & "|")
                    StrLine.Append(_moEPCD.C490.COD_MOD & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    drow = RsTemp.Select("REG_BLC ='" & _moEPCD.C490.REG.Trim & "'")
                    If drow.Length = 0 Then
                        nRow = RsTemp.NewRow
                        nRow.Item("Reg") = "9900"
                        nRow.Item("REG_BLC") = _moEPCD.C490.REG.Trim
                        nRow.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(nRow)
                    Else
                        drow(0).Item("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroC += 1
                    'REGISTRO 491
                    For Each RegC491 In .C491
                        StrLine.Append("|" & RegC491.REG.Trim & "|")
                        StrLine.Append(RegC491.COD_ITEM.Trim & "|")
                        StrLine.Append(RegC491.CST_PIS.Trim & "|")
                        StrLine.Append(RegC491.CFOP.Trim & "|")
                        StrLine.Append(RegC491.VL_ITEM.Trim & "|")
                        StrLine.Append(RegC491.VL_BC_PIS.Trim & "|")
                        StrLine.Append(RegC491.ALIQ_PIS.Trim & "|")
                        StrLine.Append(RegC491.QUANT_BC_PIS.Trim & "|")
                        StrLine.Append(RegC491.ALIQ_PIS_QUANT.Trim & "|")
                        StrLine.Append(RegC491.VL_PIS.Trim & "|")
                        StrLine.Append(RegC491.COD_CTA & "|" & System.Environment.NewLine)
                        arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        ' Unlike the other groups, this tally is assigned, not incremented. With
                        ' QtdeRegC491 = 7 and three C491 lines in this call, the row ends at 7,
                        ' and each of the three passes sets the same value. When QtdeRegC491 is 0
                        ' the lines are still written and counted in ContadorRegistroC, but no
                        ' tally row is touched.
                        If QtdeRegC491 > 0 Then
                            Dim drow1() As DataRow = RsTemp.Select("REG_BLC ='" & RegC491.REG.Trim & "'")
                            If drow1.Length = 0 Then
                                Dim nRow1 = RsTemp.NewRow
                                nRow1.Item("Reg") = "9900"
                                nRow1.Item("REG_BLC") = RegC491.REG.Trim
                                ' QtdeRegC491 is the caller's running count of C491 over the
                                ' branches written so far; the row follows it on each call, and is
                                ' created only when QtdeRegC491 is above zero.
                                nRow1.Item("QTD_REG_BLC") = QtdeRegC491
                                RsTemp.Rows.Add(nRow1)
                            Else
                                drow1(0).Item("QTD_REG_BLC") = QtdeRegC491
                            End If
                        End If
                        ' ContadorRegistroC counts each C491 line written, whatever QtdeRegC491
                        ' holds, so the C990 total follows the lines actually written.
                        ContadorRegistroC += 1
                    Next
                    'REGISTRO 495
                    For Each RegC495 In .C495
                        StrLine.Append("|" & RegC495.REG.Trim & "|")
                        StrLine.Append(RegC495.COD_ITEM.Trim & "|")
                        StrLine.Append(RegC495.CST_COFINS.Trim & "|")
                        StrLine.Append(RegC495.CFOP.Trim & "|")
                        StrLine.Append(RegC495.VL_ITEM.Trim & "|")
                        StrLine.Append(RegC495.VL_BC_COFINS.Trim & "|")
                        StrLine.Append(RegC495.ALIQ_COFINS.Trim & "|")
                        StrLine.Append(RegC495.QUANT_BC_COFINS.Trim & "|")
                        StrLine.Append(RegC495.ALIQ_COFINS_QUANT.Trim & "|")
                        StrLine.Append(RegC495.VL_COFINS.Trim & "|")
                        StrLine.Append(RegC495.COD_CTA & "|" & System.Environment.NewLine)
                        arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        If QtdeRegC495 > 0 Then
                            Dim drow1() As DataRow = RsTemp.Select("REG_BLC ='" & RegC495.REG.Trim & "'")
                            If drow1.Length = 0 Then
                                Dim nRow1 = RsTemp.NewRow
                                nRow1.Item("Reg") = "9900"
                                nRow1.Item("REG_BLC") = RegC495.REG.Trim
                                nRow1.Item("QTD_REG_BLC") = QtdeRegC495
                                RsTemp.Rows.Add(nRow1)
                            Else
                                drow1(0).Item("QTD_REG_BLC") = QtdeRegC495
                            End If
                        End If
                        ContadorRegistroC += 1
                    Next
                End If
                ' CodigoVersao picks the C500 layout. Above 5, for example 6, the line has 15
                ' fields including REG and ends with CHV_DOCe. At 5 or below, including the
                ' default 0, it has 14 fields and ends with VL_COFINS. The C501 and C505 lines are
                ' the same in both branches.
                If CodigoVersao > 5 Then
                    ' There is no Nothing check on C500, so _moEPCD.C500 must be an existing
                    ' collection, possibly empty, whenever this point is reached.
                    For Each ItemRegistroC500 In _moEPCD.C500
                        StrLine.Append("|" & ItemRegistroC500.REG.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_PART.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_MOD.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_SIT.Trim & "|")
                        StrLine.Append(ItemRegistroC500.SER.Trim & "|")
                        StrLine.Append(ItemRegistroC500.SUBSER.Trim & "|")
                        StrLine.Append(ItemRegistroC500.NUM_DOC.Trim & "|")
                        StrLine.Append(ItemRegistroC500.DT_DOC.Trim & "|")
                        StrLine.Append(ItemRegistroC500.DT_ENT.Trim & "|")
                        StrLine.Append(ItemRegistroC500.VL_DOC.Trim & "|")

                        StrLine.Append(ItemRegistroC500.VL_ICMS.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_INF.Trim & "|")
                        StrLine.Append(ItemRegistroC500.VL_PIS.Trim & "|")
                        StrLine.Append(ItemRegistroC500.VL_COFINS.Trim & "|")
                        ' CHV_DOCe is the extra closing field of the newer layout. It is joined
                        ' with & without Trim, so Nothing gives an empty field.
                        StrLine.Append(ItemRegistroC500.CHV_DOCe & "|" & System.Environment.NewLine)

                        arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        drow = RsTemp.Select("REG_BLC ='" & ItemRegistroC500.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = ItemRegistroC500.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                        'REGISTRO 501
                        For Each ItemRegistroC501 In ItemRegistroC500.C501
                            StrLine.Append("|" & ItemRegistroC501.REG.Trim & "|")
                            StrLine.Append(ItemRegistroC501.CST_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.VL_ITEM.Trim & "|")

                            StrLine.Append(ItemRegistroC501.NAT_BC_CRED.Trim & "|")
                            StrLine.Append(ItemRegistroC501.VL_BC_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.ALIQ_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.VL_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.COD_CTA & "|" & System.Environment.NewLine)

                            arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & ItemRegistroC501.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = ItemRegistroC501.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                        'REGISTRO 505
                        For Each ItemRegistroC505 In ItemRegistroC500.C505
                            StrLine.Append("|" & ItemRegistroC505.REG.Trim & "|")
                            StrLine.Append(ItemRegistroC505.CST_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.VL_ITEM.Trim & "|")

                            StrLine.Append(ItemRegistroC505.NAT_BC_CRED.Trim & "|")
                            StrLine.Append(ItemRegistroC505.VL_BC_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.ALIQ_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.VL_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.COD_CTA & "|" & System.Environment.NewLine)

                            arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & ItemRegistroC505.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = ItemRegistroC505.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                    Next
                Else
                    ' This older-layout loop repeats the newer one field for field, except that it
                    ' has no CHV_DOCe. Any change to the shared C500, C501 or C505 fields must be
                    ' made in both branches.
                    For Each ItemRegistroC500 In _moEPCD.C500
                        StrLine.Append("|" & ItemRegistroC500.REG.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_PART.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_MOD.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_SIT.Trim & "|")
                        StrLine.Append(ItemRegistroC500.SER.Trim & "|")
                        StrLine.Append(ItemRegistroC500.SUBSER.Trim & "|")
                        StrLine.Append(ItemRegistroC500.NUM_DOC.Trim & "|")
                        StrLine.Append(ItemRegistroC500.DT_DOC.Trim & "|")
                        StrLine.Append(ItemRegistroC500.DT_ENT.Trim & "|")
                        StrLine.Append(ItemRegistroC500.VL_DOC.Trim & "|")

                        StrLine.Append(ItemRegistroC500.VL_ICMS.Trim & "|")
                        StrLine.Append(ItemRegistroC500.COD_INF.Trim & "|")
                        StrLine.Append(ItemRegistroC500.VL_PIS.Trim & "|")
                        ' VL_COFINS ends the line in this layout and is joined untrimmed, where in
                        ' the newer layout it is trimmed and followed by CHV_DOCe.
                        StrLine.Append(ItemRegistroC500.VL_COFINS & "|" & System.Environment.NewLine)
                        arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                        arquivo.Write(StrLine)
                        StrLine.Remove(0, StrLine.Length)
                        drow = RsTemp.Select("REG_BLC ='" & ItemRegistroC500.REG.Trim & "'")
                        If drow.Length = 0 Then
                            nRow = RsTemp.NewRow
                            nRow.Item("Reg") = "9900"
                            nRow.Item("REG_BLC") = ItemRegistroC500.REG.Trim
                            nRow.Item("QTD_REG_BLC") = 1
                            RsTemp.Rows.Add(nRow)
                        Else
                            drow(0).Item("QTD_REG_BLC") += 1
                        End If
                        ContadorRegistroC += 1
                        'REGISTRO 501
                        For Each ItemRegistroC501 In ItemRegistroC500.C501
                            StrLine.Append("|" & ItemRegistroC501.REG.Trim & "|")
                            StrLine.Append(ItemRegistroC501.CST_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.VL_ITEM.Trim & "|")

                            StrLine.Append(ItemRegistroC501.NAT_BC_CRED.Trim & "|")
                            StrLine.Append(ItemRegistroC501.VL_BC_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.ALIQ_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.VL_PIS.Trim & "|")
                            StrLine.Append(ItemRegistroC501.COD_CTA & "|" & System.Environment.NewLine)

                            arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & ItemRegistroC501.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = ItemRegistroC501.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                        'REGISTRO 505
                        For Each ItemRegistroC505 In ItemRegistroC500.C505
                            StrLine.Append("|" & ItemRegistroC505.REG.Trim & "|")
                            StrLine.Append(ItemRegistroC505.CST_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.VL_ITEM.Trim & "|")

                            StrLine.Append(ItemRegistroC505.NAT_BC_CRED.Trim & "|")
                            StrLine.Append(ItemRegistroC505.VL_BC_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.ALIQ_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.VL_COFINS.Trim & "|")
                            StrLine.Append(ItemRegistroC505.COD_CTA & "|" & System.Environment.NewLine)

                            arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                            arquivo.Write(StrLine)
                            StrLine.Remove(0, StrLine.Length)
                            drow = RsTemp.Select("REG_BLC ='" & ItemRegistroC505.REG.Trim & "'")
                            If drow.Length = 0 Then
                                nRow = RsTemp.NewRow
                                nRow.Item("Reg") = "9900"
                                nRow.Item("REG_BLC") = ItemRegistroC505.REG.Trim
                                nRow.Item("QTD_REG_BLC") = 1
                                RsTemp.Rows.Add(nRow)
                            Else
                                drow(0).Item("QTD_REG_BLC") += 1
                            End If
                            ContadorRegistroC += 1
                        Next
                    Next
                End If
                ' C600 is a single object written once when present. Its last field, VL_COFINS, is
                ' untrimmed, and the line is tallied through SomaRegistro9900.
                If Not (_moEPCD.C600 Is Nothing) Then
                    StrLine.Append("|" & _moEPCD.C600.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C600.COD_MOD.Trim & "|")
                    StrLine.Append(_moEPCD.C600.COD_MUN.Trim & "|")
                    StrLine.Append(_moEPCD.C600.SER.Trim & "|")
                    StrLine.Append(_moEPCD.C600.SUBSER.Trim & "|")
                    StrLine.Append(_moEPCD.C600.COD_CONS.Trim & "|")
                    StrLine.Append(_moEPCD.C600.QTD_CONS.Trim & "|")
                    StrLine.Append(_moEPCD.C600.QTD_CANC.Trim & "|")
                    StrLine.Append(_moEPCD.C600.DT_DOC.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_DOC.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_DESC.Trim & "|")
                    StrLine.Append(_moEPCD.C600.CONS.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_FORN.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_SERV_NT.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_TERC.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_DA.Trim & "|")

                    StrLine.Append(_moEPCD.C600.VL_BC_ICMS.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_ICMS.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_BC_ICMS_ST.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_ICMS_ST.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C600.VL_COFINS & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C600.REG)
                End If
                'REGISTRO 601
                If Not (_moEPCD.C601 Is Nothing) Then
                    ' C601 is checked independently of C600, so it is written even when C600 is
                    ' Nothing.
                    StrLine.Append("|" & _moEPCD.C601.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C601.CST_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C601.VL_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C601.VL_BC_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C601.ALIQ_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C601.VL_PIS.Trim & "|")
                    StrLine.Append(_moEPCD.C601.COD_CTA & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C601.REG)
                End If
                'REGISTRO 605
                If Not (_moEPCD.C605 Is Nothing) Then
                    ' C605 is the COFINS counterpart of C601 and is written right after it when
                    ' both exist.
                    StrLine.Append("|" & _moEPCD.C605.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C605.CST_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C605.VL_ITEM.Trim & "|")
                    StrLine.Append(_moEPCD.C605.VL_BC_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C605.ALIQ_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C605.VL_COFINS.Trim & "|")
                    StrLine.Append(_moEPCD.C605.COD_CTA & "|" & System.Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C605.REG)
                End If

                If Not (_moEPCD.C609 Is Nothing) Then
                    ' C609 closes the unfiltered groups. Its two fields are NUM_PROC, trimmed, and
                    ' IND_PROC, untrimmed.
                    StrLine.Append("|" & _moEPCD.C609.REG.Trim & "|")
                    StrLine.Append(_moEPCD.C609.NUM_PROC.Trim & "|")
                    StrLine.Append(_moEPCD.C609.IND_PROC & "|" & System.Environment.NewLine)
                    arquivo.Flush()
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    ContadorRegistroC += 1
                    SomaRegistro9900(_moEPCD.C609.REG)
                End If
                End If
                ' This adds the C010 line itself, on every pass of the loop, including passes
                ' after the first that write only the filtered C100 tree. A branch with one C100
                ' and one C170 adds 3 in all: the C100, the C170 and this C010.
                ContadorRegistroC += 1
            Next
            ' C860 is written after the loop over all C010, so its lines follow the last branch
            ' instead of sitting under one. It is not filtered, and .C860 must not be Nothing.
            For Each RegC860 In .C860
                StrLine.Append("|" & RegC860.REG.Trim & "|")
                StrLine.Append(RegC860.COD_MOD.Trim & "|")
                StrLine.Append(RegC860.NR_SAT.Trim & "|")
                StrLine.Append(RegC860.DT_DOC.Trim & "|")
                StrLine.Append(RegC860.DOC_INI.Trim & "|")
                StrLine.Append(RegC860.DOC_FIM & "|" & System.Environment.NewLine)
                arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                arquivo.Write(StrLine)
                StrLine.Remove(0, StrLine.Length)
                drow = RsTemp.Select("REG_BLC ='" & RegC860.REG.Trim & "'")
                If drow.Length = 0 Then
                    nRow = RsTemp.NewRow
                    nRow.Item("Reg") = "9900"
                    nRow.Item("REG_BLC") = RegC860.REG.Trim
                    nRow.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(nRow)
                Else
                    drow(0).Item("QTD_REG_BLC") += 1
                End If
                ContadorRegistroC += 1
                ' Each C860 line is followed by all its C870 lines, so one C860 with four C870
                ' adds 5 to both the counter and the tallies.
                For Each RegC870 In RegC860.C870
                    StrLine.Append("|" & RegC870.REG.Trim & "|")
                    StrLine.Append(RegC870.COD_ITEM.Trim & "|")
                    StrLine.Append(RegC870.CFOP.Trim & "|")
                    StrLine.Append(RegC870.VL_ITEM.Trim & "|")
                    StrLine.Append(RegC870.VL_DESC.Trim & "|")
                    StrLine.Append(RegC870.CST_PIS.Trim & "|")
                    StrLine.Append(RegC870.VL_BC_PIS.Trim & "|")
                    StrLine.Append(RegC870.ALIQ_PIS.Trim & "|")
                    StrLine.Append(RegC870.VL_PIS.Trim & "|")
                    StrLine.Append(RegC870.CST_COFINS.Trim & "|")
                    StrLine.Append(RegC870.VL_BC_COFINS.Trim & "|")
                    StrLine.Append(RegC870.ALIQ_COFINS.Trim & "|")
                    StrLine.Append(RegC870.VL_COFINS.Trim & "|")
                    StrLine.Append(RegC870.COD_CTA & "|" & System.Environment.NewLine)
                    arquivo.Flush()              'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                    arquivo.Write(StrLine)
                    StrLine.Remove(0, StrLine.Length)
                    drow = RsTemp.Select("REG_BLC ='" & RegC870.REG.Trim & "'")
                    If drow.Length = 0 Then
                        nRow = RsTemp.NewRow
                        nRow.Item("Reg") = "9900"
                        nRow.Item("REG_BLC") = RegC870.REG.Trim
                        nRow.Item("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(nRow)
                    Else
                        drow(0).Item("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroC += 1
                Next
            Next
            ' C990 is written last because it prints the finished counter. The increment comes
            ' first so the total includes the C990 line. With a counter at 0 on entry, writing
            ' C001, one C010, one C100, two C170 and C990 prints 6.
            If Not (_moEPCD.C990 Is Nothing) Then
                ContadorRegistroC += 1
                StrLine.Append("|" & _moEPCD.C990.REG.Trim & "|")
                ' ContadorRegistroC is not reset in this method, so the printed total also
                ' includes whatever it held on entry, such as counts left from an earlier call.
                StrLine.Append(ContadorRegistroC.ToString & "|" & System.Environment.NewLine)
                arquivo.Flush() 'manter aqui pois sao arquivos grandes, e dessa forma resolve o problema de estouro de memoria
                arquivo.Write(StrLine)
                StrLine.Remove(0, StrLine.Length)
                ' The C990 tally uses create-or-increment. Across several calls that each write
                ' C990, the row counts one per call.
                drow = RsTemp.Select("REG_BLC ='" & _moEPCD.C990.REG.Trim & "'")
                If drow.Length = 0 Then
                    nRow = RsTemp.NewRow
                    nRow.Item("Reg") = "9900"
                    nRow.Item("REG_BLC") = _moEPCD.C990.REG.Trim
                    nRow.Item("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(nRow)
                Else
                    drow(0).Item("QTD_REG_BLC") += 1
                End If
            End If
        End With
    End Sub

End Class
