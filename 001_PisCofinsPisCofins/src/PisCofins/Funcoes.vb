Imports PisCofins.PisCofins
Imports System.Windows.Forms.ListBox

Namespace Global.PisCofins
Module Funcoes
    Public AliqPis As Double
    Public AliqCofins As Double

    ''' <summary>
    ''' Builds one SELECT from the arguments and binds the rows to Lst as key/value pairs. Column 0
    ''' is the shown text and column 1 is the key. For example, Tabela "X", CampoDisplay "Nome" and
    ''' CampoItemData "Id" give "Select DISTINCT Nome,Id From X".
    ''' </summary>
    Public Sub CarregaLista(ByVal Lst As ListBox, ByVal Tabela As String, ByVal CampoDisplay As String, Optional ByVal CampoItemData As String = "", _
                            Optional ByVal Criterio As String = "", Optional ByVal Ordem As String = "", Optional ByVal NotDistinct As Boolean = False, Optional ByVal Minuscula As Boolean = False)

        Dim Rs As New DataSet
        Dim consult As String

        ' The old binding is cleared first, so if RetornaRegistro does not return True the list is
        ' left empty rather than showing stale items.
        Lst.DataSource = Nothing

        ' DISTINCT is added unless NotDistinct is True, and it applies to the display and
        ' item-data columns together.
        If NotDistinct = False Then
            consult = "Select DISTINCT " & CampoDisplay  'CampoItemData na proxima linha
        Else
            consult = "Select " & CampoDisplay

        End If
        If Len(CampoItemData) > 0 Then
            consult = consult & "," & CampoItemData
        End If

        consult = consult & " From " & Tabela

        If Len(Criterio) > 0 Then
            consult = consult & " Where " & Criterio
        End If
        If Len(Ordem) > 0 Then
            consult = consult & " Order By " & Ordem
        End If

        ' Only Rs.Tables(0) is read, and columns are taken by position, so the SELECT order above
        ' is what decides display and key.
        If RetornaRegistro(Rs, consult, 0) = True Then

            Dim v_item As String, v_itemData As String


            Dim itemLista As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))()
            For Cont = 0 To Rs.Tables(0).Rows.Count - 1

                v_item = Rs.Tables(0).Rows(Cont)(0).ToString()
                ' Without an item-data column the displayed text is the item's value too.
                If Len(CampoItemData) > 0 Then v_itemData = Rs.Tables(0).Rows(Cont)(1).ToString() Else v_itemData = v_item
                itemLista.Add(New KeyValuePair(Of String, String)(v_itemData, v_item))

            Next
            ' Key holds the item data and Value holds the display text; ItensSelecionadosLista
            ' reads Key back from this same list.
            Lst.ValueMember = "Key"
            Lst.DisplayMember = "Value"
            Lst.DataSource = itemLista


        End If

    End Sub

    ''' <summary>
    ''' Calls SetSelected on every item, so it only selects all when the ListBox allows multiple
    ''' selection.
    ''' </summary>
    Public Sub Marca_Desmarca_Listas(ByVal Lst As ListBox, ByVal Tp As Boolean)
        Dim cont As Long
        'Tp - True = seleciona/Falso = retira seleção
        If Lst.Items.Count > 0 Then
            For cont = 0 To Lst.Items.Count - 1
                Lst.SetSelected(cont, Tp)
            Next cont
        End If
    End Sub
    ''' <summary>
    ''' Runs the replacements in sequence: accented vowels and ç become plain letters, and the
    ''' listed punctuation and symbols are dropped. It is declared without a return type, so callers
    ''' get an Object holding the string.
    ''' </summary>
    Public Function RetiraCaracteresEspeciais(ByVal texto As String)

        Dim retorno = Replace(texto, "ª", "")
        retorno = Replace(retorno, "º", "")
        retorno = Replace(retorno, "°", "")
        retorno = Replace(retorno, "§", "")
        retorno = Replace(retorno, "á", "a")
        retorno = Replace(retorno, "ã", "a")
        retorno = Replace(retorno, "&", "")
        retorno = Replace(retorno, "Á", "A")
        retorno = Replace(retorno, "Ã", "A")
        retorno = Replace(retorno, "â", "a")
        retorno = Replace(retorno, "Â", "A")
        retorno = Replace(retorno, "à", "a")
        retorno = Replace(retorno, "À", "A")
        retorno = Replace(retorno, "é", "e")
        retorno = Replace(retorno, "É", "E")
        retorno = Replace(retorno, "ê", "e")
        retorno = Replace(retorno, "Ê", "E")
        retorno = Replace(retorno, "í", "i")
        retorno = Replace(retorno, "Í", "I")
        retorno = Replace(retorno, "õ", "o")
        retorno = Replace(retorno, "Õ", "O")
        retorno = Replace(retorno, "ô", "o")
        retorno = Replace(retorno, "Ô", "O")
        retorno = Replace(retorno, "ó", "o")
        retorno = Replace(retorno, "Ó", "O")
        retorno = Replace(retorno, "Ú", "U")
        retorno = Replace(retorno, "ú", "u")
        retorno = Replace(retorno, "/", "")
        retorno = Replace(retorno, "\", "")
        retorno = Replace(retorno, "*", "")
        retorno = Replace(retorno, "?", "")
        retorno = Replace(retorno, ":", "")
        retorno = Replace(retorno, ";", "")
        retorno = Replace(retorno, "-", "")
        retorno = Replace(retorno, "'", "")
        retorno = Replace(retorno, ",", "")
        retorno = Replace(retorno, ".", "")
        retorno = Replace(retorno, "ç", "c")
        retorno = Replace(retorno, "Ç", "C")
        retorno = Replace(retorno, "¿", "C")
        retorno = Replace(retorno, """", "")
        retorno = Replace(retorno, ">", "")
        retorno = Replace(retorno, "<", "")
        retorno = Replace(retorno, "|", "")
        retorno = Replace(retorno, "", " ")
        retorno = Replace(retorno, "[", "")
        retorno = Replace(retorno, "]", "")
        retorno = Replace(retorno, "(", "")
        retorno = Replace(retorno, ")", "")


        Return retorno

    End Function

    ''' <summary>
    ''' Expects lst.DataSource to be the key/value list set by CarregaLista. It joins the Keys of
    ''' the selected items with commas in SelectedIndices order. For example, indices 0 and 2 with
    ''' keys "5" and "9" give "5,9", and no selection gives "".
    ''' </summary>
    Public Function ItensSelecionadosLista(ByVal lst As ListBox) As String
        Dim i As Integer
        Dim temp = ""
        Dim virgula As Boolean
        Dim itemLista As List(Of KeyValuePair(Of String, String))

        itemLista = lst.DataSource

        With lst.SelectedIndices
            If .Count > 0 Then
                For i = 0 To .Count - 1
                    ' virgula becomes True after the first key, so commas go only between items.
                    If virgula = True Then
                        temp = temp + ","
                    End If
                    temp = temp & itemLista.Item(.Item(i)).Key
                    virgula = True
                Next i
            End If
        End With
        Return temp

    End Function

    ''' <summary>
    ''' Tests each character alone with IsNumeric and keeps the ones that fail, so "AB12C" gives
    ''' "ABC".
    ''' </summary>
    Public Function Limpa_String(ByVal Campo As String) As String
        Dim caract As String
        Dim retorno As String = ""
        For i As Integer = 1 To Len(Campo)

            caract = Mid$(Campo, i, 1)
            If Not IsNumeric(caract) Then
                retorno = retorno + caract
            End If
        Next i

        Return retorno
    End Function

    ''' <summary>
    ''' Keeps only the characters IsNumeric accepts one at a time, so "(11) 2345-6789" gives
    ''' "1123456789".
    ''' </summary>
    Public Function Limpa_Numeros(ByVal Campo As String) As String
        Dim caract As String
        Dim retorno As String = ""
        For i As Integer = 1 To Len(Campo)

            caract = Mid$(Campo, i, 1)
            If IsNumeric(caract) Then
                retorno = retorno + caract
            End If
        Next i

        Return retorno
    End Function

    ''' <summary>
    ''' Shifts each character code by an amount set by its position. h cycles 1,2,3,4,5,0, and h2
    ''' stays 0, so the offsets repeat every six characters as -4, +6, +1, +7, 0, +2. For example,
    ''' "A" (65) in first position becomes code 61.
    ''' </summary>
    Public Function Crypt(texti) As String
        Dim texto As String = ""
        ' If Chr fails on a shifted code, On Error Resume Next skips that append, and the
        ' character is left out of the result.
        On Error Resume Next
        Dim h, h2, c As Long
        Dim i, ch As Long

        For i = 1 To Len(texti)
            ch = Asc(Mid(texti, i, 1))
            h = h + 1
            If h = 6 Then h = 0
            c = 0
            If h = 0 Then c = ch - (h2 - 2)
            If h = 1 Then c = ch + (h2 - 5)
            If h = 2 Then c = ch - (h2 - 4)
            If h = 3 Then c = ch + (h2 - 2)
            If h = 4 Then c = ch - (h2 - 3)
            If h = 5 Then c = ch + (h2 - 5)
            c = c + h
            texto = texto & Chr(c)
        Next i

        Crypt = texto
    End Function

    ''' <summary>
    ''' Undoes Crypt by using the opposite sign for each position, so the offsets cycle +4, -6, -1,
    ''' -7, 0, -2. Code 61 in first position returns to 65 ("A").
    ''' </summary>
    Public Function DeCrypt(texti) As String
        Dim texto As String = ""
        On Error Resume Next
        Dim h, h2, c As Long
        Dim i, ch As Long

        For i = 1 To Len(texti)
            ch = Asc(Mid(texti, i, 1))
            h = h + 1
            If h = 6 Then h = 0
            c = 0
            If h = 0 Then c = ch + (h2 - 2)
            If h = 1 Then c = ch - (h2 - 5)
            If h = 2 Then c = ch + (h2 - 4)
            If h = 3 Then c = ch - (h2 - 2)
            If h = 4 Then c = ch + (h2 - 3)
            If h = 5 Then c = ch - (h2 - 5)
            c = c - h
            texto = texto & Chr(c)
        Next i

        DeCrypt = texto
    End Function

End Module
End Namespace
