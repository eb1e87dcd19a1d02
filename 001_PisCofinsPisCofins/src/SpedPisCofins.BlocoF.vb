Imports PisCofins.PisCofins.Registros
Imports PisCofins.PisCofins.BLL
Imports BLL.libClassesProjeto
Imports LANDETRA.BLL
Imports System.Text

Partial Public Class SpedPisCofins

#Region "Bloco F"
    ''' <summary>
    ''' Writes block F in this order: F001 opens the block, then each F010 branch with its own F100
    ''' and F120 records and the single records F111 through F800, and finally F990 with the line
    ''' count. The order of the F010 list decides the order of the branches in the file.
    ''' </summary>
    Public Sub GerarArquivoTexto_Bloco_F(ByVal _moEPCD As Escrituracao_PisCofins_Digital, Optional ByVal StrFilial As String = "",
                           Optional ByVal FinalArquivo As Integer = 0, Optional ByVal QtdeFiliais_F As Integer = 0,
                           Optional ByVal QtdeReg150 As Long = 0, Optional ByVal QtdeReg200 As Long = 0,
                           Optional ByVal QtdeReg400 As Long = 0, Optional ByVal QtdeFiliais_A As Integer = 0)

        ' Holds the rows returned by each RsTemp.Select lookup. It is reassigned before every
        ' check, so its content matters only for the If that follows each lookup.
        Dim dr() As DataRow
        ' One builder is reused for every record: a record is appended field by field, written to
        ' arquivo and then cleared, so it never holds more than one record's text at a time.
        Dim Texto As New System.Text.StringBuilder
        Dim vData As String = ""
        ' Scratch row for the 9900 control table. A fresh row is made each time a record type is
        ' first seen, and it is added to RsTemp straight away.
        Dim RowControle As DataRow
        ' Branch code of the F010 being written. It is compared with COD_FILIAL on F100 and F120
        ' records to pick which of them go under this branch.
        Dim CodFilial As Integer

        vData = FRM_PISCOFINS.MSK_DT_FIM.Text

        'F001
        If _moEPCD.F001 IsNot Nothing Then
            '-------------------------------------------------
            'BLOCO F - ABERTURA DO BLOCO F
            Texto.Append("" & "|" & _moEPCD.F001.REG.Trim & "|")

            ' IND_MOV is trimmed and written as the only data field, so the F001 line has the form
            ' |F001|value|.
            Texto.Append(_moEPCD.F001.IND_MOV.Trim & "|" & System.Environment.NewLine)

            ' Flush runs before Write, so it pushes out what earlier writes left buffered, not the
            ' line written by the Write that follows. The same Flush, Write and clear sequence
            ' repeats for every record below.
            arquivo.Flush()
            arquivo.Write(Texto)
            Texto.Remove(0, Texto.Length)

            ' The record type is pasted between single quotes in the filter expression, so a REG
            ' value must not contain a quote.
            dr = RsTemp.Select("REG_BLC ='" & _moEPCD.F001.REG.Trim & "'")

            ' For F001, F010, F100, F120 and F990 a "9900" row is added only the first time the
            ' record type is seen, so QTD_REG_BLC must already hold the final total then. The
            ' single records F111 to F800 add one to theirs for each line (SomaRegistro9900).
            If dr.Length = 0 Then
                ' Each control row fills the same three columns: Reg = 9900, the record type in
                ' REG_BLC, and its line total in QTD_REG_BLC.
                RowControle = RsTemp.NewRow()
                RowControle("Reg") = "9900"
                RowControle("REG_BLC") = _moEPCD.F001.REG.Trim
                ' F001 appears once per file, so its total is fixed at 1.
                RowControle("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(RowControle)
            End If

            ' ContadorRegistroF is not reset in this method, so the value F990 reports is whatever
            ' the counter held on entry plus every line counted here, F001 included.
            ContadorRegistroF += 1
        End If

        ' If the F010 list is empty the loop body never runs. Then none of F100 through F800 is
        ' written even when set, and the block holds only F001 and F990.
        For Each _rF010 As RegF010 In _moEPCD.F010
            ' CInt throws if COD_FILIAL is not numeric. The resulting code is what ties F100 and
            ' F120 records to this branch.
            CodFilial = CInt(_rF010.COD_FILIAL)

            'F010
            Texto.Append("" & "|" & _rF010.REG.Trim & "|")

            ' Each record starts with a pipe and ends with a pipe and a line break, so the fields
            ' sit between delimiters, as in |F010|cnpj|.
            Texto.Append(_rF010.CNPJ.Trim & "|" & System.Environment.NewLine)

            arquivo.Flush()
            arquivo.Write(Texto)
            ' Clearing the builder after each write keeps it holding only the record being built.
            Texto.Remove(0, Texto.Length)

            ' One line is counted for each F010 branch written.
            ContadorRegistroF += 1

            dr = RsTemp.Select("REG_BLC ='" & _rF010.REG.Trim & "'")

            ' Only on the first branch is there no F010 row yet. On every later branch the Select
            ' finds the row made here and the If is skipped.
            If dr.Length = 0 Then
                RowControle = RsTemp.NewRow()
                RowControle("Reg") = "9900"
                ' The row is created on the first branch, before the other branches exist in the
                ' file. The total therefore comes from QtdeFiliais_F and not from counting. For
                ' example, 3 branches give QTD_REG_BLC = 3 on the first pass.
                RowControle("REG_BLC") = "F010"
                ' If the caller leaves QtdeFiliais_F at its default of 0, this row records 0
                ' however many F010 lines are written.
                RowControle("QTD_REG_BLC") = QtdeFiliais_F
                RsTemp.Rows.Add(RowControle)
            End If

            'F100
            For Each _rF100 As RegF100 In _moEPCD.F100.Where(Function(a) a.COD_FILIAL = CodFilial)

                ' Only F100 records whose COD_FILIAL equals the branch code come here. A record
                ' matching no F010 is never written, and a record whose code is shared by two F010
                ' entries is written under each of them.
                Texto.Append("" & "|" & _rF100.REG.Trim & "|")
                ' Every field is a string that is only trimmed here, so any number or date
                ' formatting must already be done in the record. A field left as Nothing makes
                ' Trim throw, while an empty string leaves two pipes side by side.
                Texto.Append(_rF100.IND_OPER.Trim & "|")
                Texto.Append(_rF100.COD_PART.Trim & "|")
                Texto.Append(_rF100.COD_ITEM.Trim & "|")
                Texto.Append(_rF100.DT_OPER.Trim & "|")
                Texto.Append(_rF100.VL_OPER.Trim & "|")
                Texto.Append(_rF100.CST_PIS.Trim & "|")
                Texto.Append(_rF100.VL_BC_PIS.Trim & "|")
                Texto.Append(_rF100.ALIQ_PIS.Trim & "|")
                Texto.Append(_rF100.VL_PIS.Trim & "|")
                Texto.Append(_rF100.CST_COFINS.Trim & "|")
                Texto.Append(_rF100.VL_BC_COFINS.Trim & "|")
                Texto.Append(_rF100.ALIQ_COFINS.Trim & "|")
                Texto.Append(_rF100.VL_COFINS.Trim & "|")
                Texto.Append(_rF100.NAT_BC_CRED.Trim & "|")
                Texto.Append(_rF100.IND_ORIG_CRED.Trim & "|")
                Texto.Append(_rF100.COD_CTA.Trim & "|")
                Texto.Append(_rF100.COD_CCUS.Trim & "|")
                ' DESC_DOC_OPER is the last field, so it carries the closing pipe and the line
                ' break that end the record.
                Texto.Append(_rF100.DESC_DOC_OPER.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ' Counted once per F100 line actually written.
                ContadorRegistroF += 1

                ' This lookup runs after every F100 line, but only the first F100 line written in
                ' the whole method finds no row and creates one. Every later line finds that row
                ' and does nothing.
                dr = RsTemp.Select("REG_BLC ='" & _rF100.REG.Trim & "'")

                ' If no F100 line is written at all, this block never runs and RsTemp gets no F100
                ' row.
                If dr.Length = 0 Then
                    RowControle = RsTemp.NewRow()
                    RowControle("Reg") = "9900"
                    RowControle("REG_BLC") = _rF100.REG.Trim
                    ' The total is the whole F100 list, not this branch's share, because the row
                    ' is added only once. For example, 4 records in one branch and 2 in another
                    ' give 6.
                    RowControle("QTD_REG_BLC") = _moEPCD.F100.Count
                    RsTemp.Rows.Add(RowControle)
                End If
            Next

            ' F111 through F800 are single objects that are not filtered by branch. They sit
            ' inside the branch loop, so each one is appended once for every F010 branch.
            If _moEPCD.F111 IsNot Nothing Then
                ' Reg F100 Complemento 15/01/2025
                Texto.Append("" & "|" & _moEPCD.F111.REG.Trim & "|")
                ' F111 is written once after all of the branch's F100 lines, not after each F100.
                ' Its layout is the record type followed by NUM_PROC and IND_PROC, the same
                ' three-field layout that F129, F139 and F211 use below.
                Texto.Append(_moEPCD.F111.NUM_PROC.Trim & "|")
                Texto.Append(_moEPCD.F111.IND_PROC.Trim & "|" & System.Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)
                ' Because this runs once per branch, two F010 entries add 2 to ContadorRegistroF
                ' for F111 alone.
                ContadorRegistroF += 1
                ' The REG passed here is not trimmed, unlike the values used in the Select filters
                ' for F001, F010, F100, F120 and F990.
                SomaRegistro9900(_moEPCD.F111.REG)
            End If

            ' F120
            For Each _rF120 As RegF120 In _moEPCD.F120.Where(Function(a) a.COD_FILIAL = CodFilial)

                ' Same branch filter as F100. Within a branch the file order is F010, its F100
                ' lines, F111, its F120 lines, then F129.
                Texto.Append("" & "|" & _rF120.REG.Trim & "|")
                Texto.Append(_rF120.NAT_BC_CRED.Trim & "|")
                Texto.Append(_rF120.IDENT_BEM_IMOB.Trim & "|")
                Texto.Append(_rF120.IND_ORIG_CRED.Trim & "|")
                Texto.Append(_rF120.IND_UTIL_BEM_IMOB.Trim & "|")
                Texto.Append(_rF120.VL_OPER_DEP.Trim & "|")
                Texto.Append(_rF120.PARC_OPER_NAO_BC_CRED.Trim & "|")
                Texto.Append(_rF120.CST_PIS.Trim & "|")
                Texto.Append(_rF120.VL_BC_PIS.Trim & "|")
                Texto.Append(_rF120.ALIQ_PIS.Trim & "|")
                Texto.Append(_rF120.VL_PIS.Trim & "|")
                Texto.Append(_rF120.CST_COFINS.Trim & "|")
                Texto.Append(_rF120.VL_BC_COFINS.Trim & "|")
                Texto.Append(_rF120.ALIQ_COFINS.Trim & "|")
                Texto.Append(_rF120.VL_COFINS.Trim & "|")
                Texto.Append(_rF120.COD_CTA.Trim & "|")
                Texto.Append(_rF120.COD_CCUS.Trim & "|")
                Texto.Append(_rF120.DESC_BEM_IMOB.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1

                dr = RsTemp.Select("REG_BLC ='" & _rF120.REG.Trim & "'")

                ' As with F100, an empty or unmatched F120 list means this never runs and no F120
                ' control row is added.
                If dr.Length = 0 Then
                    RowControle = RsTemp.NewRow()
                    RowControle("Reg") = "9900"
                    RowControle("REG_BLC") = _rF120.REG.Trim
                    ' As with F100, the whole F120 list is counted, covering all branches at once.
                    RowControle("QTD_REG_BLC") = _moEPCD.F120.Count
                    RsTemp.Rows.Add(RowControle)
                End If
            Next

            ' F129 comes after all of this branch's F120 lines and before F130, whether or not any
            ' F120 line was written for the branch.
            If _moEPCD.F129 IsNot Nothing Then
                ' Reg F120 Complemento 15/01/2025 
                Texto.Append("" & "|" & _moEPCD.F129.REG.Trim & "|")
                Texto.Append(_moEPCD.F129.NUM_PROC.Trim & "|")
                Texto.Append(_moEPCD.F129.IND_PROC.Trim & "|" & System.Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)
                ' Complement lines are counted like any other line, so F990 includes them.
                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F129.REG)
            End If

            ' F130 is not filtered by COD_FILIAL. Its field list has MES_OPER_AQUIS, VL_OPER_AQUIS
            ' and IND_NR_PARC where F120 has VL_OPER_DEP, so the two layouts cannot share code.
            If _moEPCD.F130 IsNot Nothing Then
                '130
                Texto.Append("" & "|" & _moEPCD.F130.REG.Trim & "|")
                Texto.Append(_moEPCD.F130.NAT_BC_CRED.Trim & "|")
                Texto.Append(_moEPCD.F130.IDENT_BEM_IMOB.Trim & "|")
                Texto.Append(_moEPCD.F130.IND_ORIG_CRED.Trim & "|")
                Texto.Append(_moEPCD.F130.IND_UTIL_BEM_IMOB.Trim & "|")
                Texto.Append(_moEPCD.F130.MES_OPER_AQUIS.Trim & "|")
                Texto.Append(_moEPCD.F130.VL_OPER_AQUIS.Trim & "|")
                Texto.Append(_moEPCD.F130.PARC_OPER_NAO_BC_CRED.Trim & "|")
                Texto.Append(_moEPCD.F130.VL_BC_CRED.Trim & "|")
                Texto.Append(_moEPCD.F130.IND_NR_PARC.Trim & "|")
                Texto.Append(_moEPCD.F130.CST_PIS.Trim & "|")
                Texto.Append(_moEPCD.F130.VL_BC_PIS.Trim & "|")
                Texto.Append(_moEPCD.F130.ALIQ_PIS.Trim & "|")
                Texto.Append(_moEPCD.F130.VL_PIS.Trim & "|")
                Texto.Append(_moEPCD.F130.CST_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F130.VL_BC_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F130.ALIQ_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F130.VL_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F130.COD_CTA.Trim & "|")
                Texto.Append(_moEPCD.F130.COD_CCUS.Trim & "|")
                Texto.Append(_moEPCD.F130.DESC_BEM_IMOB.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)
                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F130.REG)
            End If

            ' F139 follows F130 and is written even when F130 is Nothing, because each single
            ' record has its own independent check.
            If _moEPCD.F139 IsNot Nothing Then
                ' Reg F130 Complemento 15/01/2025 
                Texto.Append("" & "|" & _moEPCD.F139.REG.Trim & "|")
                Texto.Append(_moEPCD.F139.NUM_PROC.Trim & "|")
                Texto.Append(_moEPCD.F139.IND_PROC.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)
                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F139.REG)
            End If

            ' F150 ends with COD_CTA after DESC_EST, so its field order differs from F120 and
            ' F130, which end with DESC_BEM_IMOB.
            If _moEPCD.F150 IsNot Nothing Then
                ' F150
                Texto.Append("" & "|" & _moEPCD.F150.REG.Trim & "|")
                Texto.Append(_moEPCD.F150.NAT_BC_CRED.Trim & "|")
                Texto.Append(_moEPCD.F150.VL_TOT_EST.Trim & "|")
                Texto.Append(_moEPCD.F150.EST_IMP.Trim & "|")
                Texto.Append(_moEPCD.F150.VL_BC_EST.Trim & "|")
                Texto.Append(_moEPCD.F150.VL_BC_MEN_EST.Trim & "|")
                Texto.Append(_moEPCD.F150.CST_PIS.Trim & "|")
                Texto.Append(_moEPCD.F150.ALIQ_PIS.Trim & "|")
                Texto.Append(_moEPCD.F150.VL_CRED_PIS.Trim & "|")
                Texto.Append(_moEPCD.F150.CST_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F150.ALIQ_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F150.VL_CRED_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F150.DESC_EST.Trim & "|")
                Texto.Append(_moEPCD.F150.COD_CTA.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F150.REG)
            End If

            ' F200 is the longest record here, with 22 fields counting REG. A line of 22 fields
            ' holds 23 pipes, and INF_COMP closes it.
            If _moEPCD.F200 IsNot Nothing Then
                '200
                Texto.Append("" & "|" & _moEPCD.F200.REG.Trim & "|")
                Texto.Append(_moEPCD.F200.IND_OPER.Trim & "|")
                Texto.Append(_moEPCD.F200.UNID_IMOB.Trim & "|")
                Texto.Append(_moEPCD.F200.IDENT_EMP.Trim & "|")
                Texto.Append(_moEPCD.F200.DESC_UNID_IMOB.Trim & "|")
                Texto.Append(_moEPCD.F200.NUM_CONT.Trim & "|")
                Texto.Append(_moEPCD.F200.CPF_CNPJ_ADQU.Trim & "|")
                Texto.Append(_moEPCD.F200.DT_OPER.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_TOT_VEND.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_REC_ACUM.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_TOT_REC.Trim & "|")
                Texto.Append(_moEPCD.F200.CST_PIS.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_BC_PIS.Trim & "|")
                Texto.Append(_moEPCD.F200.ALIQ_PIS.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_PIS.Trim & "|")
                Texto.Append(_moEPCD.F200.CST_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_BC_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F200.ALIQ_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F200.VL_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F200.PERC_REC_RECEB.Trim & "|")
                Texto.Append(_moEPCD.F200.IND_NAT_EMP.Trim & "|")
                Texto.Append(_moEPCD.F200.INF_COMP.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F200.REG)
            End If

            ' F205 and F210 each follow F200, F205 first. No link between them is checked, so each
            ' appears only when its own object is set.
            If _moEPCD.F205 IsNot Nothing Then
                '205
                Texto.Append("" & "|" & _moEPCD.F205.REG.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CUS_INC_ACUM_ANT.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CUS_INC_PER_ESC.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CUS_INC_ACUM.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_EXC_BC_CUS_INC_ACUM.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_BC_CUS_INC.Trim & "|")
                Texto.Append(_moEPCD.F205.CST_PIS.Trim & "|")
                Texto.Append(_moEPCD.F205.ALIQ_PIS.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_PIS_ACUM.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_PIS_DESC_ANT.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_PIS_DESC.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_PIS_DESC_FUT.Trim & "|")
                Texto.Append(_moEPCD.F205.CST_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F205.ALIQ_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_COFINS_ACUM.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_COFINS_DESC_ANT.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_COFINS_DESC.Trim & "|")
                Texto.Append(_moEPCD.F205.VL_CRED_COFINS_DESC_FUT.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F205.REG)
            End If

            ' F210 has 11 fields counting REG. Its two credit values, VL_CRED_PIS_UTIL and
            ' VL_CRED_COFINS_UTIL, each follow their own CST and rate.
            If _moEPCD.F210 IsNot Nothing Then
                '210
                Texto.Append("" & "|" & _moEPCD.F210.REG.Trim & "|")
                Texto.Append(_moEPCD.F210.VL_CUS_ORC.Trim & "|")
                Texto.Append(_moEPCD.F210.VL_EXC.Trim & "|")
                Texto.Append(_moEPCD.F210.VL_CUS_ORC_AJU.Trim & "|")
                Texto.Append(_moEPCD.F210.VL_BC_CRED.Trim & "|")
                Texto.Append(_moEPCD.F210.CST_PIS.Trim & "|")
                Texto.Append(_moEPCD.F210.ALIQ_PIS.Trim & "|")
                Texto.Append(_moEPCD.F210.VL_CRED_PIS_UTIL.Trim & "|")
                Texto.Append(_moEPCD.F210.CST_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F210.ALIQ_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F210.VL_CRED_COFINS_UTIL.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F210.REG)
            End If

            ' F211 is written right after F210 but does not depend on it; only its own Nothing
            ' check decides.
            If _moEPCD.F211 IsNot Nothing Then
                ' 211
                Texto.Append("" & "|" & _moEPCD.F211.REG.Trim & "|")
                Texto.Append(_moEPCD.F211.NUM_PROC.Trim & "|")
                Texto.Append(_moEPCD.F211.IND_PROC.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F211.REG)
            End If

            ' F600 carries its own CNPJ field, separate from the branch CNPJ in F010, so the same
            ' value is written under every branch.
            If _moEPCD.F600 IsNot Nothing Then
                '600 
                Texto.Append("" & "|" & _moEPCD.F600.REG.Trim & "|")
                Texto.Append(_moEPCD.F600.IND_NAT_RET.Trim & "|")
                Texto.Append(_moEPCD.F600.DT_RET.Trim & "|")
                Texto.Append(_moEPCD.F600.VL_BC_RET.Trim & "|")
                Texto.Append(_moEPCD.F600.VL_RET.Trim & "|")
                Texto.Append(_moEPCD.F600.COD_REC.Trim & "|")
                Texto.Append(_moEPCD.F600.IND_NAT_REC.Trim & "|")
                Texto.Append(_moEPCD.F600.CNPJ.Trim & "|")
                Texto.Append(_moEPCD.F600.VL_RET_PIS.Trim & "|")
                Texto.Append(_moEPCD.F600.VL_RET_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F600.IND_DEC.Trim & "|" & System.Environment.NewLine)
                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F600.REG)
            End If

            ' F700 ends with INF_COMP, as F200 does, and also carries its own CNPJ field.
            If _moEPCD.F700 IsNot Nothing Then
                '700
                Texto.Append("" & "|" & _moEPCD.F700.REG.Trim & "|")
                Texto.Append(_moEPCD.F700.IND_ORI_DED.Trim & "|")
                Texto.Append(_moEPCD.F700.IND_NAT_DED.Trim & "|")
                Texto.Append(_moEPCD.F700.VL_DED_PIS.Trim & "|")
                Texto.Append(_moEPCD.F700.VL_DED_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F700.VL_BC_OPER.Trim & "|")
                Texto.Append(_moEPCD.F700.CNPJ.Trim & "|")
                Texto.Append(_moEPCD.F700.INF_COMP.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)
                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F700.REG)
            End If

            ' F800 is the last record inside the branch loop, so the next branch's F010 line
            ' follows it directly in the file.
            If _moEPCD.F800 IsNot Nothing Then
                '800
                Texto.Append("" & "|" & _moEPCD.F800.REG.Trim & "|")
                Texto.Append(_moEPCD.F800.IND_NAT_EVEN.Trim & "|")
                Texto.Append(_moEPCD.F800.DT_EVEN.Trim & "|")
                Texto.Append(_moEPCD.F800.CNPJ_SUCED.Trim & "|")
                Texto.Append(_moEPCD.F800.PA_CONT_CRED.Trim & "|")
                Texto.Append(_moEPCD.F800.COD_CRED.Trim & "|")
                Texto.Append(_moEPCD.F800.VL_CRED_PIS.Trim & "|")
                Texto.Append(_moEPCD.F800.VL_CRED_COFINS.Trim & "|")
                Texto.Append(_moEPCD.F800.PER_CRED_CIS.Trim & "|" & System.Environment.NewLine)

                arquivo.Flush()
                arquivo.Write(Texto)
                Texto.Remove(0, Texto.Length)

                ContadorRegistroF += 1
                SomaRegistro9900(_moEPCD.F800.REG)
            End If
        Next

        ' The closing record is written only when F990 is set. Without it, no line carries the
        ' total of ContadorRegistroF.
        If _moEPCD.F990 IsNot Nothing Then
            '---------------------------------------------
            'BLOCO F - ENCERRAMENTO DO BLOCO F
            ContadorRegistroF += 1
            ' Conta este registro.
            Texto.Append("" & "|" & _moEPCD.F990.REG.Trim & "|")

            ' The count goes out as a plain integer, with no padding.
            Texto.Append(ContadorRegistroF.ToString & "|" & System.Environment.NewLine)

            ' Worked count, starting from a counter of 0: F001 gives 1, two F010 lines give 3,
            ' three F100 lines give 6, and the increment for F990 makes 7, so the closing line
            ' reads |F990|7|.
            arquivo.Flush()
            arquivo.Write(Texto)
            Texto.Remove(0, Texto.Length)

            ' If an earlier call already added the F990 row to RsTemp, this lookup finds it, no
            ' second row is made, and the total stays 1.
            dr = RsTemp.Select("REG_BLC ='" & _moEPCD.F990.REG.Trim & "'")

            If dr.Length = 0 Then
                RowControle = RsTemp.NewRow()
                RowControle("Reg") = "9900"
                RowControle("REG_BLC") = _moEPCD.F990.REG.Trim
                ' F990 closes the block once, so its total is 1.
                RowControle("QTD_REG_BLC") = 1
                RsTemp.Rows.Add(RowControle)
            End If
        End If
    End Sub
#End Region

End Class
