' Writes the M block of the PIS/Cofins text file from the records held in an
' Escrituracao_PisCofins_Digital object. It writes one pipe-delimited line per record, in a fixed
' order, and each child record follows its parent line directly. Every line is built in one
' StringBuilder, handed to the shared writer arquivo, and cleared before the next record. Each
' written line also adds one to the shared counter ContadorRegistroM and records its code in the
' shared table RsTemp, either inline or through SomaRegistro9900, so that later 9900 records can
' report per-code counts. The closing M990 line writes the counter itself, so it has to stay the
' last line of the method.
Imports System.Windows.Forms
Imports PisCofins.UTIL_PIS_COFINS
Imports PisCofins.Util
Imports PisCofins.CTR_EFD
Imports System.Text
Imports PisCofins.PisCofins.Registros
Imports PisCofins.UTIL_PIS_COFINS.Funcoes

Partial Public Class SpedPisCofins



    ''' <summary>
    ''' Single records (M001, M211, M230, M300, M350, M611, M620, M630, M700, M990) are skipped when
    ''' Nothing, and the lists are walked in order, so an empty list writes nothing. QtdeM200 only
    ''' decides whether the M205, M210, M220, M605, M610 and M620 detail lists inside each M200 and
    ''' M600 are written, which happens just when it is above 1. ContadorRegistroM and RsTemp are
    ''' not reset here, so whatever they hold on entry carries into the M990 total and the 9900
    ''' counts.
    ''' </summary>
    Public Sub GerarArquivoTexto_Bloco_M(_moEPCD As Escrituracao_PisCofins_Digital, QtdeM200 As Integer)
        ' Holds the RsTemp rows whose REG_BLC equals the current record code; only the first match
        ' is ever read or changed.
        Dim drsBusca() As DataRow
        ' Scratch row for a code that has no 9900 row yet; it is filled and added to RsTemp in the
        ' same step.
        Dim drTemp As DataRow
        ' One builder is shared by every record; it holds at most one line at a time because it is
        ' emptied after each write.
        Dim txt As New StringBuilder
        Dim DT_FIN As String


        DT_FIN = FRM_PISCOFINS.MSK_DT_FIM.Text
        ' M001 is written only when the object is present; with Nothing the block has no opening
        ' line and the counter goes straight on to the M100 records.
        If Not _moEPCD.M001 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M001" ABERTURA DO BLOCO""""""""""''''''''''''''''''''
            txt.Append("|" & _moEPCD.M001.REG.Trim & "|")
            ' Fields are trimmed and each is closed by a pipe, so a REG of " X " with an IND_MOV
            ' of "0" becomes |X|0| followed by a newline. Trim on a field that is Nothing raises
            ' NullReferenceException, so every field written here must hold a string.
            txt.Append(_moEPCD.M001.IND_MOV.Trim & "|" & Environment.NewLine)

            ' The writer is flushed before this text is handed to it, so the flush covers text
            ' from earlier writes, not the text written just after it.
            arquivo.Flush()
            arquivo.Write(txt)
            ' Emptying the builder here is what keeps records apart; without it the next Write
            ' would send this line again along with the next one.
            txt.Remove(0, txt.Length)
            ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            ' The trimmed code sits inside a single-quoted filter literal, so a REG containing a
            ' quote would break the Select expression.
            drsBusca = RsTemp.Select("REG_BLC ='" & _moEPCD.M001.REG.Trim & "'")
            ' A 9900 row for the code is created with count 1 only when none exists. There is no
            ' Else branch, so if RsTemp already holds a row for this code from before the call,
            ' that row keeps its count unchanged.
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow
                ' Reg marks the row as a 9900 entry, REG_BLC holds the counted record code and
                ' QTD_REG_BLC the number of lines written with it.
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = _moEPCD.M001.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            End If
            ' Counts the opening line toward the total that M990 writes at the end of the block.
            ContadorRegistroM += 1
        End If

        ' Each M100 line is followed by its own M105 children and then, when its reduction value
        ' is above zero, by the M110 adjustment lines, before the next M100 begins.
        For Each IM100 As RegM100 In _moEPCD.M100
            ''''''''''''''''''''''''''''''''''REGISTRO ""M100"  CRÉDITO DE PIS/PASEP RELATIVO AO PERÍODO"""''''''''''
            txt.Append("|" & IM100.REG.Trim & "|")
            ' The Append calls fix the column order of the line, so inserting or moving one shifts
            ' every later column by one position.
            txt.Append(IM100.COD_CRED.Trim & "|")
            txt.Append(IM100.IND_CRED_ORI.Trim & "|")
            txt.Append(IM100.VL_BC_PIS.Trim & "|")
            txt.Append(IM100.ALIQ_PIS.Trim & "|")
            txt.Append(IM100.QUANT_BC_PIS.Trim & "|")
            txt.Append(IM100.ALIQ_PIS_QUANT.Trim & "|")
            txt.Append(IM100.VL_CRED.Trim & "|")
            txt.Append(IM100.VL_AJUS_ACRES.Trim & "|")
            txt.Append(IM100.VL_AJUS_REDUC.Trim & "|")
            txt.Append(IM100.VL_CRED_DIF.Trim & "|")
            txt.Append(IM100.VL_CRED_DISP.Trim & "|")
            txt.Append(IM100.IND_DESC_CRED.Trim & "|")
            txt.Append(IM100.VL_CRED_DESC.Trim & "|")
            ' The last field carries both its closing pipe and the line break, so every line ends
            ' with a pipe just before the newline.
            txt.Append(IM100.SLD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)

            ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            ' The first M100 creates its 9900 row with 1, and each later M100 adds 1, so three
            ' M100 lines give QTD_REG_BLC = 3. RsTemp is not cleared here, so a row left from
            ' before this call is incremented rather than replaced.
            drsBusca = RsTemp.Select("REG_BLC ='" & IM100.REG.Trim & "'")
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = IM100.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            Else
                ' drsBusca(0) is the first matching row. Its QTD_REG_BLC is read as an Object,
                ' incremented through late binding and stored back, so the count grows by one for
                ' each M100 line.
                drsBusca(0)("QTD_REG_BLC") += 1
            End If
            ' Every M100 line adds one to the block counter, whether its 9900 row was new or
            ' already there.
            ContadorRegistroM += 1
            ' M105 children are read from this M100's own list, so they land directly after their
            ' parent line and before any M110 lines.
            For Each IM105 As RegM105 In IM100.M105
                ''''''''''''''''''''''''''''''''''REGISTRO ""M105"  DETALHAMENTO DA BASE DE CÁLCULO DO CRÉDITO APURADO NO 
                '---------------   PERÍODO DE APURAÇÃO DO PIS/PASEP" """"""''''''''''''
                txt.Append("|" & IM105.REG.Trim & "|")
                txt.Append(IM105.NAT_BC_CRED.Trim & "|")
                txt.Append(IM105.CST_PIS.Trim & "|")
                txt.Append(IM105.VL_BC_PIS_TOT.Trim & "|")
                txt.Append(IM105.VL_BC_PIS_CUM.Trim & "|")
                txt.Append(IM105.VL_BC_PIS_NC.Trim & "|")
                txt.Append(IM105.VL_BC_PIS.Trim & "|")
                txt.Append(IM105.QUANT_BC_PIS_TOT.Trim & "|")
                txt.Append(IM105.QUANT_BC_PIS.Trim & "|")
                txt.Append(IM105.DESC_CRED.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(txt)
                txt.Remove(0, txt.Length)

                ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                drsBusca = RsTemp.Select("REG_BLC ='" & IM105.REG.Trim & "'")
                ' Same tally as for M100: the first M105 creates the row with 1 and each later
                ' one, under any M100, adds 1.
                If drsBusca.Length = 0 Then
                    drTemp = RsTemp.NewRow
                    drTemp("Reg") = "9900"
                    drTemp("REG_BLC") = IM105.REG.Trim
                    drTemp("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(drTemp)
                Else
                    drsBusca(0)("QTD_REG_BLC") += 1
                End If
                ' Child lines count toward the block total just as parent lines do.
                ContadorRegistroM += 1

            Next
            ' VL_AJUS_REDUC is text here (it is trimmed above), so the comparison converts it to a
            ' number first. A value of zero skips the adjustments, and text that cannot be
            ' converted raises an exception at this point.
            If IM100.VL_AJUS_REDUC > 0 Then
                ' The M110 lines are taken from the document-wide list _moEPCD.M110, not from the
                ' current M100. Every M100 whose reduction is above zero writes that same full
                ' list, so with two such M100 records each M110 is written and counted twice.
                For Each IM110 As RegM110 In _moEPCD.M110
                    ''''''''''''''''''''''''''''''''''REGISTRO ""M110"  AJUSTES DE CRÉDITOS DE PIS/PASEP APURADO""NO PERÍODO 
                    txt.Append("|" & IM110.REG.Trim & "|")
                    txt.Append(IM110.IND_AJ.Trim & "|")
                    txt.Append(IM110.VL_AJ.Trim & "|")
                    txt.Append(IM110.COD_AJ.Trim & "|")
                    txt.Append(IM110.NUM_DOC.Trim & "|")
                    txt.Append(IM110.DESCR_AJ.Trim & "|")
                    ' DT_REF is written as stored after trimming; no date formatting happens here.
                    txt.Append(IM110.DT_REF.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM110.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM110.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ' Each M110 written, including repeats under another M100, adds one to the
                    ' counter.
                    ContadorRegistroM += 1
                Next
            End If


        Next
        ' Each M200 consolidation line is always written and counted; its M205, M210 and M220
        ' details follow it only when QtdeM200 is above 1.
        For Each IM200 As RegM200 In _moEPCD.M200
            ''''''''''''''''''''''''''''''''''REGISTRO ""M200"  CONSOLIDAÇAO DA CONTRIB PARA O PIS/PASEP DO""
            '----------------------------------------------PERÍODO  """""''''''''''''''''''''''''''''''''
            txt.Append("|" & IM200.REG.Trim & "|")
            ' Values are written as the model holds them, trimmed but neither formatted nor
            ' checked.
            txt.Append(IM200.VL_TOT_CONT_NC_PER.Trim & "|")
            txt.Append(IM200.VL_TOT_CRED_DESC.Trim & "|")
            txt.Append(IM200.VL_TOT_CRED_DESC_ANT.Trim & "|")

            txt.Append(IM200.VL_TOT_CONT_NC_DEV.Trim & "|")
            txt.Append(IM200.VL_RET_NC.Trim & "|")
            txt.Append(IM200.VL_OUT_DED_NC.Trim & "|")
            txt.Append(IM200.VL_CONT_NC_REC.Trim & "|")
            txt.Append(IM200.VL_TOT_CONT_CUM_PER.Trim & "|")
            txt.Append(IM200.VL_RET_CUM.Trim & "|")
            txt.Append(IM200.VL_OUT_DED_CUM.Trim & "|")
            txt.Append(IM200.VL_CONT_CUM_REC.Trim & "|")
            txt.Append(IM200.VL_TOT_CONT_REC.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)

            ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            drsBusca = RsTemp.Select("REG_BLC ='" & IM200.REG.Trim & "'")
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = IM200.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            Else
                ' With several M200 records, the first creates its row with 1 and the rest add 1,
                ' so two M200 lines leave QTD_REG_BLC at 2.
                drsBusca(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1

            ' With QtdeM200 at 0 or 1 this loop is skipped, so none of this M200's M205 lines are
            ' written, counted in ContadorRegistroM or tallied in RsTemp.
            If QtdeM200 > 1 Then  '30/01/2020
                ' M205 children come from the current M200, which keeps them right after their
                ' parent line.
                For Each IM205 As RegM205 In IM200.M205
                    '''''''''''''''''''''''''''''''''''REGISTRO ""M205"  Valor de Impostos Não-Cumulativos Apurados 
                    txt.Append("|" & IM205.REG.Trim & "|")
                    txt.Append(IM205.NUM_CAMPO.Trim & "|")
                    txt.Append(IM205.COD_REC.Trim & "|")
                    txt.Append(IM205.VL_DEBITO.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM205.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM205.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If

            ' The same QtdeM200 test guards each of the three detail lists separately, so for a
            ' given call all three are written or all three are skipped.
            If QtdeM200 > 1 Then '30/01/2020
                ' All M210 lines of this M200 follow its M205 lines, because the loops run one
                ' after the other.
                For Each IM210 As RegM210 In IM200.M210
                    ''''''''''''''''''''''''''''''''''REGISTRO ""M210"   DETALHAMENTO DA CONTRIB PARA O PIS/PASEP
                    '-------------------------------DO PERÍODO     -----"""""""''''''''''''''''''''''''''''''
                    txt.Append("|" & IM210.REG.Trim & "|")
                    txt.Append(IM210.COD_CONT.Trim & "|")
                    txt.Append(IM210.VL_REC_BRT.Trim & "|")
                    txt.Append(IM210.VL_BC_CONT.Trim & "|")
                    txt.Append(IM210.VL_AJUS_ACRES_BC_PIS.Trim & "|")
                    txt.Append(IM210.VL_AJUS_REDUC_BC_PIS.Trim & "|")
                    txt.Append(IM210.VL_BC_CONT_AJUS.Trim & "|")
                    txt.Append(IM210.ALIQ_PIS.Trim & "|")
                    txt.Append(IM210.QUANT_BC_PIS.Trim & "|")
                    txt.Append(IM210.ALIQ_PIS_QUANT.Trim & "|")
                    txt.Append(IM210.VL_CONT_APUR.Trim & "|")
                    txt.Append(IM210.VL_AJUS_ACRES.Trim & "|")
                    txt.Append(IM210.VL_AJUS_REDUC.Trim & "|")
                    txt.Append(IM210.VL_CONT_DIFER.Trim & "|")
                    txt.Append(IM210.VL_CONT_DIFER_ANT.Trim & "|")
                    txt.Append(IM210.VL_CONT_PER.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM210.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM210.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If
            ' Last of the three gated lists; M220 lines come after the M210 lines of the same
            ' M200.
            If QtdeM200 > 1 Then '30/01/2020
                For Each IM220 As RegM220 In IM200.M220
                    ''''''''''''''''''''''''''''''''''REGISTRO ""M220"  AJUSTES DA CONTRIB PARA O PIS/PASEP APURADA NO 
                    '----------------------------- ---------NO PERÍODO   """""'''''''''''''''''''''''''''''''''''''
                    txt.Append("|" & IM220.REG.Trim & "|")
                    txt.Append(IM220.IND_AJ.Trim & "|")
                    txt.Append(IM220.VL_AJ.Trim & "|")
                    txt.Append(IM220.COD_AJ.Trim & "|")
                    txt.Append(IM220.NUM_DOC.Trim & "|")
                    txt.Append(IM220.DESCR_AJ.Trim & "|")
                    txt.Append(IM220.DT_REF.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM220.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM220.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If

        Next


        ' M211 is a single optional record written once, after every M200 and its details, not
        ' under a particular M200.
        If Not _moEPCD.M211 Is Nothing Then
            '''''''''''''''REGISTRO ""M211"   EXCLUSAO DA BASE DE CÁLCULO POR RATEIO DO CRÉDITO PRESUMIDO DAS 
            '----------------------------OPERAÇÕES DA ATIVIDADE DA COOPERATIVA   """""""''''''''''''''''''''''''''
            txt.Append("|" & _moEPCD.M211.REG.Trim & "|")
            txt.Append(_moEPCD.M211.IND_TIP_COOP.Trim & "|")
            txt.Append(_moEPCD.M211.VL_BC_CONT_ANT_EXC_COOP.Trim & "|")
            txt.Append(_moEPCD.M211.VL_EXC_COOP_GER.Trim & "|")
            txt.Append(_moEPCD.M211.VL_EXC_ESP_COOP.Trim & "|")
            txt.Append(_moEPCD.M211.VL_BC_CONT.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ' M211 is counted and tallied like the repeating records, in M990 and in 9900.
            ContadorRegistroM += 1
            ' SomaRegistro9900 is given REG as stored, without the Trim that the inline 9900
            ' lookups apply to the code.
            SomaRegistro9900(_moEPCD.M211.REG)
        End If

        ' M230 is written once when present and, like M211, counted here and tallied through
        ' SomaRegistro9900.
        If Not _moEPCD.M230 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M230"   VENDAS CANCELADAS E DESCONTOS INCONDICIONAIS 
            ''''''''''''''''''''''''''''''''''-------CONCEDIDOS """""''''''''''''
            txt.Append("|" & _moEPCD.M230.REG.Trim & "|")
            txt.Append(_moEPCD.M230.CNPJ.Trim & "|")
            txt.Append(_moEPCD.M230.VL_VEND.Trim & "|")
            txt.Append(_moEPCD.M230.VL_NAO_RECEB.Trim & "|")
            txt.Append(_moEPCD.M230.VL_CONT_DIF.Trim & "|")
            txt.Append(_moEPCD.M230.VL_CRED_DIF.Trim & "|")
            txt.Append(_moEPCD.M230.COD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M230.REG)
        End If


        ' M300 follows the same single-record pattern: one line, one count and one
        ' SomaRegistro9900 call.
        If Not _moEPCD.M300 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M300"   DETALHAMENTO CONTRIBUIÇÕES DIFERIDAS   """""''''''''
            txt.Append("|" & _moEPCD.M300.REG.Trim & "|")
            txt.Append(_moEPCD.M300.COD_CONT.Trim & "|")
            txt.Append(_moEPCD.M300.VL_CONT_APUR_DIFER.Trim & "|")
            txt.Append(_moEPCD.M300.NAT_CRED_DESC.Trim & "|")
            txt.Append(_moEPCD.M300.VL_CRED_DESC_DIFER.Trim & "|")
            txt.Append(_moEPCD.M300.VL_CONT_DIFER_ANT.Trim & "|")
            txt.Append(_moEPCD.M300.PER_APUR.Trim & "|")
            txt.Append(_moEPCD.M300.DT_RECEB.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M300.REG)
        End If
        ''''''''''''''''''''''''''''''''''REGISTRO ""M350"   
        If Not _moEPCD.M350 Is Nothing Then
            ' M350 is the last single record before the M400 list; the order of these If blocks is
            ' the order of the lines in the file.
            txt.Append("|" & _moEPCD.M350.REG.Trim & "|")
            txt.Append(_moEPCD.M350.VL_TOT_FOL.Trim & "|")
            txt.Append(_moEPCD.M350.VL_EXC_BC.Trim & "|")
            txt.Append(_moEPCD.M350.VL_TOT_BC.Trim & "|")
            txt.Append(_moEPCD.M350.ALIQ_PIS_FOL.Trim & "|")
            txt.Append(_moEPCD.M350.VL_TOT_CONT_FOL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M350.REG)
        End If

        ' Each M400 line is followed by all of its M410 children before the next M400 starts.
        For Each IM400 As RegM400 In _moEPCD.M400
            '''''''''''''''''''''''''''''''''''REGISTRO ""M400"  RECEITAS TRIBUTADAS COM ALIQ. DIFERENCIADA    """""'''''''''''''
            txt.Append("|" & IM400.REG.Trim & "|")
            txt.Append(IM400.CST_PIS.Trim & "|")
            txt.Append(IM400.VL_TOT_REC.Trim & "|")
            txt.Append(IM400.COD_CTA.Trim & "|")
            txt.Append(IM400.DESC_COMPL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)

            ''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            drsBusca = RsTemp.Select("REG_BLC ='" & IM400.REG.Trim & "'")
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow()
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = IM400.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            Else
                drsBusca(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            ' M410 children come from the current M400, so their lines group under their parent.
            For Each IM410 As RegM410 In IM400.M410
                ''''''''''''''''''''''''''''''''''REGISTRO ""M410"   DETALHAMENTO VENDAS A ALIQ. DIFERENCIADA   """""'''''
                txt.Append("|" & IM410.REG.Trim & "|")
                txt.Append(IM410.NAT_REC.Trim & "|")
                txt.Append(IM410.VL_REC.Trim & "|")
                txt.Append(IM410.COD_CTA.Trim & "|")
                txt.Append(IM410.DESC_COMPL.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(txt)
                txt.Remove(0, txt.Length)

                ' Same tally as the commented lookups: the first M410 creates the row with 1, and
                ' later ones add 1.
                drsBusca = RsTemp.Select("REG_BLC ='" & IM410.REG.Trim & "'")
                If drsBusca.Length = 0 Then
                    drTemp = RsTemp.NewRow()
                    drTemp("Reg") = "9900"
                    drTemp("REG_BLC") = IM410.REG.Trim
                    drTemp("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(drTemp)
                Else
                    drsBusca(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1


            Next

        Next

        ' The M500 loop has the same shape as the M100 loop: the parent line, its M505 children,
        ' then the M510 adjustments when its reduction is above zero.
        For Each IM500 As RegM500 In _moEPCD.M500
            ''''''''''''''''''''''''''''''''''REGISTRO ""M500"  CRÉDITO DE COFINS RELATIVO AO PERÍODO"""''''''''''
            txt.Append("|" & IM500.REG.Trim & "|")
            txt.Append(IM500.COD_CRED.Trim & "|")
            txt.Append(IM500.IND_CRED_ORI.Trim & "|")
            txt.Append(IM500.VL_BC_COFINS.Trim & "|")
            txt.Append(IM500.ALIQ_COFINS.Trim & "|")
            txt.Append(IM500.QUANT_BC_COFINS.Trim & "|")
            txt.Append(IM500.ALIQ_COFINS_QUANT.Trim & "|")

            txt.Append(IM500.VL_CRED.Trim & "|")
            txt.Append(IM500.VL_AJUS_ACRES.Trim & "|")
            txt.Append(IM500.VL_AJUS_REDUC.Trim & "|")
            txt.Append(IM500.VL_CRED_DIFER.Trim & "|")
            txt.Append(IM500.VL_CRED_DISP.Trim & "|")
            txt.Append(IM500.IND_DESC_CRED.Trim & "|")

            txt.Append(IM500.VL_CRED_DESC.Trim & "|")
            txt.Append(IM500.SLD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)

            ''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            drsBusca = RsTemp.Select("REG_BLC ='" & IM500.REG.Trim & "'")
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow()
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = IM500.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            Else
                drsBusca(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            ' M505 children come from the current M500 and follow it directly.
            For Each IM505 As RegM505 In IM500.M505
                ''''''''''''''''''''''''''''''''''REGISTRO ""M505"  DETALHAMENTO DA BASE DE CÁLCULO DO CRÉDITO APURADO NO 
                '---------------   PERÍODO DE APURAÇÃO DA COFINS" """"""''''''''''''
                txt.Append("|" & IM505.REG.Trim & "|")
                txt.Append(IM505.NAT_BC_CRED.Trim & "|")
                txt.Append(IM505.CST_COFINS.Trim & "|")

                txt.Append(IM505.VL_BC_COFINS_TOT.Trim & "|")
                txt.Append(IM505.VL_BC_COFINS_CUM.Trim & "|")
                txt.Append(IM505.VL_BC_COFINS_NC.Trim & "|")

                txt.Append(IM505.VL_BC_COFINS.Trim & "|")
                txt.Append(IM505.QUANT_BC_COFINS_TOT.Trim & "|")
                txt.Append(IM505.QUANT_BC_COFINS.Trim & "|")
                txt.Append(IM505.DESC_CRED.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(txt)
                txt.Remove(0, txt.Length)

                ''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                drsBusca = RsTemp.Select("REG_BLC ='" & IM505.REG.Trim & "'")
                If drsBusca.Length = 0 Then
                    drTemp = RsTemp.NewRow()
                    drTemp("Reg") = "9900"
                    drTemp("REG_BLC") = IM505.REG.Trim
                    drTemp("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(drTemp)
                Else
                    drsBusca(0)("QTD_REG_BLC") += 1
                End If
                ContadorRegistroM += 1

            Next


            ' As for M100, the text value is converted to a number, so zero skips the adjustments
            ' and text that cannot be converted raises an exception.
            If IM500.VL_AJUS_REDUC > 0 Then
                ' M510 lines come from the document-wide list _moEPCD.M510, so every M500 passing
                ' the test above writes and counts the same full list again.
                For Each IM510 As RegM510 In _moEPCD.M510
                    ''''''''''''''''''''''''''''''''''REGISTRO ""M510"  AJUSTES DE CRÉDITOS DE COFINS APURADO""NO PERÍODO 
                    txt.Append("|" & IM510.REG.Trim & "|")
                    txt.Append(IM510.IND_AJ.Trim & "|")
                    txt.Append(IM510.VL_AJ.Trim & "|")
                    txt.Append(IM510.COD_AJ.Trim & "|")
                    txt.Append(IM510.NUM_DOC.Trim & "|")
                    txt.Append(IM510.DESCR_AJ.Trim & "|")
                    txt.Append(IM510.DT_REF.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM510.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow()
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM510.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If


        Next
        ' The M600 loop has the same shape as the M200 loop: the consolidation line is always
        ' written, and its M605, M610 and M620 details only when QtdeM200 is above 1.
        For Each IM600 As RegM600 In _moEPCD.M600
            ''''''''''''''''''''''''''''''''''REGISTRO ""M600"  CONSOLIDAÇAO DA CONTRIB PARA A COFINS DO""
            '----------------------------------------------PERÍODO  """""''''''''''''''''''''''''''''''''
            txt.Append("|" & IM600.REG.Trim & "|")
            txt.Append(IM600.VL_TOT_CONT_NC_PER.Trim & "|")
            txt.Append(IM600.VL_TOT_CRED_DESC.Trim & "|")
            txt.Append(IM600.VL_TOT_CRED_DESC_ANT.Trim & "|")

            txt.Append(IM600.VL_TOT_CONT_NC_DEV.Trim & "|")
            txt.Append(IM600.VL_RET_NC.Trim & "|")
            txt.Append(IM600.VL_OUT_DED_NC.Trim & "|")
            txt.Append(IM600.VL_CONT_NC_REC.Trim & "|")
            txt.Append(IM600.VL_TOT_CONT_CUM_PER.Trim & "|")
            txt.Append(IM600.VL_RET_CUM.Trim & "|")
            txt.Append(IM600.VL_OUT_DED_CUM.Trim & "|")
            txt.Append(IM600.VL_CONT_CUM_REC.Trim & "|")
            txt.Append(IM600.VL_TOT_CONT_REC.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)

            ''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            drsBusca = RsTemp.Select("REG_BLC ='" & IM600.REG.Trim & "'")
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow()
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = IM600.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            Else
                ' M600 lines keep a 9900 row of their own, separate from the M200 row, counted the
                ' same way.
                drsBusca(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            ' Same gate as for the M200 details; with QtdeM200 at 1 or below, no M605 line is
            ' written or counted.
            If QtdeM200 > 1 Then '30/01/2020
                For Each IM605 As RegM605 In IM600.M605
                    '''''''''''''''''''''''''''''''''''REGISTRO ""M605"  Valor de Impostos Não-Cumulativos Apurados 
                    txt.Append("|" & IM605.REG.Trim & "|")
                    txt.Append(IM605.NUM_CAMPO.Trim & "|")
                    txt.Append(IM605.COD_REC.Trim & "|")
                    txt.Append(IM605.VL_DEBITO.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)


                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM605.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow()
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM605.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If

            ' The M610 details of this M600 follow its M605 lines, under the same gate.
            If QtdeM200 > 1 Then '30/01/2020
                For Each IM610 As RegM610 In IM600.M610
                    ''''''''''''''''''''''''''''''''''REGISTRO ""M610"   DETALHAMENTO DA CONTRIB PARA A COFINS
                    '-------------------------------DO PERÍODO     -----"""""""''''''''''''''''''''''''''''''
                    txt.Append("|" & IM610.REG.Trim & "|")
                    txt.Append(IM610.COD_CONT.Trim & "|")
                    txt.Append(IM610.VL_REC_BRT.Trim & "|")
                    txt.Append(IM610.VL_BC_CONT.Trim & "|")
                    txt.Append(IM610.VL_AJUS_ACRES_BC_PIS.Trim & "|")
                    txt.Append(IM610.VL_AJUS_REDUC_BC_PIS.Trim & "|")
                    txt.Append(IM610.VL_BC_CONT_AJUS.Trim & "|")
                    txt.Append(IM610.ALIQ_COFINS.Trim & "|")
                    txt.Append(IM610.QUANT_BC_COFINS.Trim & "|")
                    txt.Append(IM610.ALIQ_COFINS_QUANT.Trim & "|")
                    txt.Append(IM610.VL_CONT_APUR.Trim & "|")
                    txt.Append(IM610.VL_AJUS_ACRES.Trim & "|")
                    txt.Append(IM610.VL_AJUS_REDUC.Trim & "|")
                    txt.Append(IM610.VL_CONT_DIFER.Trim & "|")
                    txt.Append(IM610.VL_CONT_DIFER_ANT.Trim & "|")
                    txt.Append(IM610.VL_CONT_PER.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM610.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow()
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM610.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If
            If QtdeM200 > 1 Then '30/01/2020
                ' These M620 children belong to the current M600. A separate standalone M620
                ' record may also be written after M611, and both kinds of line add to
                ' ContadorRegistroM.
                For Each IM620 As RegM620 In IM600.M620
                    ''''''''''''''''''''''''''''''''''REGISTRO ""M620"  AJUSTES DA CONTRIB PARA A COFINS APURADA NO 
                    '----------------------------- ---------NO PERÍODO   """""'''''''''''''''''''''''''''''''''''''
                    txt.Append("|" & IM620.REG.Trim & "|")
                    txt.Append(IM620.IND_AJ.Trim & "|")
                    txt.Append(IM620.VL_AJ.Trim & "|")
                    txt.Append(IM620.COD_AJ.Trim & "|")
                    txt.Append(IM620.NUM_DOC.Trim & "|")
                    txt.Append(IM620.DESCR_AJ.Trim & "|")
                    txt.Append(IM620.DT_REF.Trim & "|" & Environment.NewLine)

                    arquivo.Flush()
                    arquivo.Write(txt)
                    txt.Remove(0, txt.Length)

                    ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
                    drsBusca = RsTemp.Select("REG_BLC ='" & IM620.REG.Trim & "'")
                    If drsBusca.Length = 0 Then
                        drTemp = RsTemp.NewRow()
                        drTemp("Reg") = "9900"
                        drTemp("REG_BLC") = IM620.REG.Trim
                        drTemp("QTD_REG_BLC") = 1
                        RsTemp.Rows.Add(drTemp)
                    Else
                        drsBusca(0)("QTD_REG_BLC") += 1
                    End If
                    ContadorRegistroM += 1
                Next
            End If

        Next


        ' M611, M620, M630 and M700 are single optional records counted and tallied like M211.
        ' When Nothing, they add no line and no count.
        If Not _moEPCD.M611 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M611"   EXCLUSAO DA BASE DE CÁLCULO POR RATEIO DO CRÉDITO PRESUMIDO DAS 
            '----------------------------OPERAÇÕES DA ATIVIDADE DA COOPERATIVA   """"""""'''''''''''''''''''''
            txt.Append("|" & _moEPCD.M611.REG.Trim & "|")
            txt.Append(_moEPCD.M611.IND_TIP_COOP.Trim & "|")
            txt.Append(_moEPCD.M611.VL_BC_CONT_ANT_EXC_COOP.Trim & "|")
            txt.Append(_moEPCD.M611.VL_EXC_COOP_GER.Trim & "|")
            txt.Append(_moEPCD.M611.VL_EXC_ESP_COOP.Trim & "|")
            txt.Append(_moEPCD.M611.VL_BC_CONT.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M611.REG)
        End If

        ' This standalone M620 is read from the document itself, apart from the M620 children
        ' written inside the M600 loop, and it is written whether or not QtdeM200 exceeds 1.
        If Not _moEPCD.M620 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M620"   AJUSTES DA CONTRIB PARA A COFINS APURADA
            '-------------------------------NO PERÍODO     -----"""""""'''''
            txt.Append("|" & _moEPCD.M620.REG.Trim & "|")
            txt.Append(_moEPCD.M620.IND_AJ.Trim & "|")
            txt.Append(_moEPCD.M620.VL_AJ.Trim & "|")
            txt.Append(_moEPCD.M620.COD_AJ.Trim & "|")
            txt.Append(_moEPCD.M620.NUM_DOC.Trim & "|")
            txt.Append(_moEPCD.M620.DESCR_AJ.Trim & "|")
            txt.Append(_moEPCD.M620.DT_REF.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M620.REG)
        End If

        ' M630 uses the same field layout as M230 and is written once when present.
        If Not _moEPCD.M630 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M630"   VENDAS CANCELADAS E DESCONTOS INCONDICIONAIS
            '-------------------------------CONCEDIDOS     -----"""""""'''''
            txt.Append("|" & _moEPCD.M630.REG.Trim & "|")
            txt.Append(_moEPCD.M630.CNPJ.Trim & "|")
            txt.Append(_moEPCD.M630.VL_VEND.Trim & "|")
            txt.Append(_moEPCD.M630.VL_NAO_RECEB.Trim & "|")
            txt.Append(_moEPCD.M630.VL_CONT_DIF.Trim & "|")
            txt.Append(_moEPCD.M630.VL_CRED_DIF.Trim & "|")
            txt.Append(_moEPCD.M630.COD_CRED.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M630.REG)
        End If

        ' M700 uses the same field layout as M300 and is the last single record before the M800
        ' list.
        If Not _moEPCD.M700 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M700"   DETALHAMENTO CONTRIBUIÇÕES DIFERIDAS   """""''''''''''
            txt.Append("|" & _moEPCD.M700.REG.Trim & "|")
            txt.Append(_moEPCD.M700.COD_CONT.Trim & "|")
            txt.Append(_moEPCD.M700.VL_CONT_APUR_DIFER.Trim & "|")
            txt.Append(_moEPCD.M700.NAT_CRED_DESC.Trim & "|")
            txt.Append(_moEPCD.M700.VL_CRED_DESC_DIFER.Trim & "|")
            txt.Append(_moEPCD.M700.VL_CONT_DIFER_ANT.Trim & "|")
            txt.Append(_moEPCD.M700.PER_APUR.Trim & "|")
            txt.Append(_moEPCD.M700.DT_RECEB.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ContadorRegistroM += 1
            SomaRegistro9900(_moEPCD.M700.REG)
        End If

        ' Each M800 line is followed by all of its M810 children, the same parent-then-children
        ' pattern as M400 and M410.
        For Each IM800 As RegM800 In _moEPCD.M800
            ''''''''''''''''''''''''''''''''''REGISTRO ""M800"   

            ''''''''''''''''''''''''''''''''''---------------------------------------------''''''''''''''''''''''''''''
            txt.Append("|" & IM800.REG.Trim & "|")
            txt.Append(IM800.CST_COFINS.Trim & "|")
            txt.Append(IM800.VL_TOT_REC.Trim & "|")
            txt.Append(IM800.COD_CTA.Trim & "|")
            txt.Append(IM800.DESC_COMPL.Trim & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            drsBusca = RsTemp.Select("REG_BLC ='" & IM800.REG.Trim & "'")
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow()
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = IM800.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)
            Else
                drsBusca(0)("QTD_REG_BLC") += 1
            End If
            ContadorRegistroM += 1
            For Each IM810 As RegM810 In IM800.M810
                ''''''''''''''''''''''''''''''''''REGISTRO ""M810"   DETALHAMENTO VENDAS A ALIQ. DIFERENCIADA   """""'''''
                txt.Append("|" & IM810.REG.Trim & "|")
                txt.Append(IM810.NAT_REC.Trim & "|")
                txt.Append(IM810.VL_REC.Trim & "|")
                txt.Append(IM810.COD_CTA.Trim & "|")
                txt.Append(IM810.DESC_COMPL.Trim & "|" & Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(txt)
                txt.Remove(0, txt.Length)

                ' Tally as elsewhere: a new code starts at 1, and each later M810 adds 1.
                drsBusca = RsTemp.Select("REG_BLC ='" & IM810.REG.Trim & "'")
                If drsBusca.Length = 0 Then
                    drTemp = RsTemp.NewRow()
                    drTemp("Reg") = "9900"
                    drTemp("REG_BLC") = IM810.REG.Trim
                    drTemp("QTD_REG_BLC") = 1
                    RsTemp.Rows.Add(drTemp)
                Else
                    drsBusca(0)("QTD_REG_BLC") += 1
                End If
                ' The last list lines are counted here, before M990 reads the counter.
                ContadorRegistroM += 1

            Next
        Next


        ' M990 closes the block and must run after every other record, because it writes the
        ' counter those records built up. With M990 Nothing, no closing line is written and the
        ' counter is not raised for it.
        If Not _moEPCD.M990 Is Nothing Then
            ''''''''''''''''''''''''''''''''''REGISTRO ""M990"   ENCERRAMENTO DO BLOCO M """"""''''''''''''
            ContadorRegistroM += 1
            ' The counter was raised just above, before it is written, so the total includes this
            ' closing line: if it held 40 after the last M810, this line reports 41.
            txt.Append("|" & _moEPCD.M990.REG.Trim & "|")
            txt.Append(ContadorRegistroM.ToString & "|" & Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(txt)
            txt.Remove(0, txt.Length)
            ''''''''''''''''''''''''''''''''''''GERAR REGISTRO 9900'''''''''''''''''''''''''''''''''''''''''''
            drsBusca = RsTemp.Select("REG_BLC ='" & _moEPCD.M990.REG.Trim & "'")
            ' As for M001, a 9900 row is only created when missing, so an existing M990 row keeps
            ' its count.
            If drsBusca.Length = 0 Then
                drTemp = RsTemp.NewRow()
                drTemp("Reg") = "9900"
                drTemp("REG_BLC") = _moEPCD.M990.REG.Trim
                drTemp("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(drTemp)


            End If


        End If
    End Sub
End Class
