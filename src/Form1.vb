' Reads one or more XML tax registers from a chosen folder and writes new XML reports built from
' them. The source names are assembled from the code fields, the period and the register numbers.
' Telo_Program drives the whole run: it resolves the period, resets shared state through
' ClearPeremens, opens every matching source and passes each line through Obrabotka_ShapkaReestr
' and then Obrabotka_FailReestr. Obrabotka_ShapkaReestr rewrites the header into the output, and
' Obrabotka_FailReestr parses table cells into the form-level arrays. ZanosInReestr then merges
' rows by code, or by code, month and year for the second table, writes the sorted tables, totals
' and signature lines, and closes the output. All of these share StrText, s, FileDodatok5,
' ThisSchemaName and the arrays, so each output must be cleared, headed, parsed and finished in
' that order before the next one starts.
Imports System.IO
Imports System.Text
Public Class Form1

#Region "Load Form"
    ''' <summary>
    ''' Line currently being processed. The Obrabotka methods read it and may overwrite it, and
    ''' whatever it holds when Obrabotka_ShapkaReestr reaches its write call is the text that goes
    ''' to the output.
    ''' </summary>
    Dim StrText As String
    ''' <summary>
    ''' Unmodified copy of the current source line. It lets the HNAME line be written in its
    ''' original form after StrText has been reused for generated tags.
    ''' </summary>
    Dim s As String
    Dim TekZn As String
    ''' <summary>
    ''' One of the five schema strings declared below. It selects the root element, the document
    ''' codes and the extra header tags written for the current output.
    ''' </summary>
    Dim ThisSchemaName As String
    ''' <summary>
    ''' Rjd is the row slot being filled or visited. RjdT1 and RjdT2 hold the highest slot stored so
    ''' far for the first and second table. RjdA1 and RjdA2 are added to each ROWNUM so that rows
    ''' from a later month file land after the rows already read.
    ''' </summary>
    Dim Rjd As Integer, RjdT1 As Integer, RjdT2 As Integer
    Dim RjdA1 As Integer, RjdA2 As Integer, RjdT3 As Integer
    ''' <summary>
    ''' indT1, indT2 and indT3 are the index of the last group built for each output table; -1 means
    ''' no group yet. ind receives LastIndexOf results.
    ''' </summary>
    Dim ind As Integer, indT1 As Integer, indT2 As Integer, indT3 As Integer
    Dim NomZp As Integer
    ''' <summary>
    ''' Each work array is declared with this upper bound, so it has 10001 slots (0 to 10000). A
    ''' ROWNUM plus its offset must stay within that range.
    ''' </summary>
    Dim RazmerArrays As Integer = 10000
    ''' <summary>
    ''' Sort keys of the group set being written. After Array.Sort, Sort_Array reads them from the
    ''' top end of the array.
    ''' </summary>
    Dim ArraySortCislo(RazmerArrays) As Double '- Для возможности сортировки
    ''' <summary>
    ''' Array1 arrays hold first-table cells by row slot. ZanosInReestr compacts them in place into
    ''' groups, using Znac as the grouping key, Suma and SumaPDV as the totals, and Sort as the sort
    ''' key.
    ''' </summary>
    Dim Array1Kod(RazmerArrays) As String
    Dim Array1Sort(RazmerArrays) As Double
    Dim Array1Tip(RazmerArrays) As String
    Dim Array1Sum(RazmerArrays) As Double
    Dim Array1PDV(RazmerArrays) As Double
    Dim Array1Znac(RazmerArrays) As String
    Dim Array1INN(RazmerArrays) As String
    Dim Array1Suma(RazmerArrays) As Double
    Dim Array1SumaPDV(RazmerArrays) As Double
    ''' <summary>
    ''' Array2 arrays hold second-table cells by row slot. SumNo and PDVNo feed the 030 groups kept
    ''' in Array3, and Sum and PDV feed the 020 groups that are compacted back into Array2.
    ''' </summary>
    Dim Array2Kod(RazmerArrays) As String
    Dim Array2Sort(RazmerArrays) As Double
    Dim Array2Mon(RazmerArrays) As Byte
    Dim Array2Yar(RazmerArrays) As Integer
    Dim Array2Tip(RazmerArrays) As String
    Dim Array2Sum(RazmerArrays) As Double
    Dim Array2PDV(RazmerArrays) As Double
    Dim Array2SumNo(RazmerArrays) As Double
    Dim Array2PDVNo(RazmerArrays) As Double
    Dim Array2Znac(RazmerArrays) As String
    Dim Array2Suma(RazmerArrays) As Double
    Dim Array2SumaPDV(RazmerArrays) As Double
    ''' <summary>
    ''' Groups for the 030 table, kept apart from Array2. Array3Copy always receives the sort key;
    ''' Array3Sort receives it only when sorting is checked.
    ''' </summary>
    Dim Array3Kod(RazmerArrays) As String
    Dim Array3Sort(RazmerArrays) As Double
    Dim Array3Copy(RazmerArrays) As Double
    Dim Array3Mon(RazmerArrays) As Byte
    Dim Array3Yar(RazmerArrays) As Integer
    Dim Array3Znac(RazmerArrays) As String
    Dim Array3Suma(RazmerArrays) As Double
    Dim Array3PDV(RazmerArrays) As Double
    ''' <summary>
    ''' Mont is the month used in file names and in HZM. When a quarter is built from monthly
    ''' registers, Mont, Mont2 and Mont3 are its three months.
    ''' </summary>
    Dim Mont As Byte, Mont2 As Byte, Mont3 As Byte
    ''' <summary>
    ''' Telo_Program clears all three flags and then sets at most one of them: month mode, quarter
    ''' built from three monthly registers, or quarter built from a quarterly register.
    ''' </summary>
    Dim IsFromMesMes As Boolean = False
    Dim IsFromMesKv As Boolean = False
    Dim IsFromKvKv As Boolean = False
    ''' <summary>
    ''' Output writer. Telo_Program opens it, both Obrabotka_ShapkaReestr and ZanosInReestr write to
    ''' it, and ZanosInReestr closes it.
    ''' </summary>
    Dim FileDodatok5 As StreamWriter
    ''' <summary>
    ''' False while source header lines are still being copied. It turns true once the line
    ''' containing DECLARBODY has been written.
    ''' </summary>
    Dim IsBody As Boolean
    ''' <summary>
    ''' Signature lines captured from the source header and written at the end of the output. If the
    ''' source has no HBUH line, FIO_Buch stays a nil element.
    ''' </summary>
    Dim FIO_Boss As String = ""
    Dim FIO_Buch As String = "<HBUH xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
    Dim IndexListBoxMesKv As Byte
    ''' <summary>
    ''' Today's day, month and year as two, two and four digits, written into HFILL.
    ''' </summary>
    Dim SokrToDay As String
    ''' <summary>
    ''' Totals for the current table. SumInsi and SumInsiPDV collect first-table groups whose code
    ''' is not positive; these go to row R001.
    ''' </summary>
    Dim AllSum As Double
    Dim AllPDV As Double
    Dim SumInsi As Double
    Dim SumInsiPDV As Double
    ''' <summary>
    ''' These strings are compared against ThisSchemaName and inserted at characters 15 to 20 of
    ''' source file names.
    ''' </summary>
    Dim Schema As String = "J12015"
    Dim SchemaFOP As String = "F12015"
    Dim SchemaSH As String = "J12090"
    Dim SchemaPererPred As String = "J12008"
    Dim SchemaSpec As String = "J12094"

    ''' <summary>
    ''' Restores the last used inputs from My.Settings, padding the numeric ones with zeros, for
    ''' example DPI 512 becomes "0512" and OKPO 1234567 becomes "01234567".
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LabelDir.Text = My.Settings.DirOPZ
        TextBoxNomer.Text = Format(My.Settings.Nomer, "00")
        TextBoxNomer2.Text = Format(My.Settings.Nomer2, "00")
        TextBoxNomer3.Text = Format(My.Settings.Nomer3, "00")
        TextBoxNomerDod5.Text = Format(My.Settings.NomerDod5, "00")
        TextBoxMonth.Text = My.Settings.Mon
        TextBoxYear.Text = My.Settings.Yar
        TextBoxOKPO.Text = Format(My.Settings.KodOKPO, "00000000")
        TextBoxDPI.Text = Format(My.Settings.KodDPI, "0000")
        ' If this assignment changes the index, it raises ListBoxMesKv_SelectedIndexChanged, which
        ' shows or hides the quarter inputs before the call below.
        ListBoxMesKv.SelectedIndex = My.Settings.IndexListBoxMesKv
        Me.Text = "Створення додатку 5 з реєстру податкових накладних" & " (1.29.21)"

        CheckBoxSort.Checked = My.Settings.SortTIN

        ' In month mode this returns at once. In quarter mode it converts a month in the box to
        ' its quarter and relabels the register-number inputs.
        ViborKvartal()
    End Sub
#End Region

#Region "Код для выбора директории с сохраняемым отчетом"
    ''' <summary>
    ''' After a folder is picked, fills zero-valued DPI and OKPO boxes from the name of a register
    ''' file already in that folder.
    ''' </summary>
    Private Sub ButtonDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDir.Click
        Dim DubleFind As Boolean = False
        Dim ifile As String
        FolderBrowserDialogDir.SelectedPath = LabelDir.Text
        If FolderBrowserDialogDir.ShowDialog() = Windows.Forms.DialogResult.OK Then
            LabelDir.Text = FolderBrowserDialogDir.SelectedPath
            For Each foundFiles As String In My.Computer.FileSystem.GetFiles(FolderBrowserDialogDir.SelectedPath)
                ifile = My.Computer.FileSystem.GetName(foundFiles)
                Try 'Перевірка 4-х останніх знаків, має бути .xml
                    ' Only names of exactly 47 characters ending in .xml match the layout
                    ' Telo_Program builds: DPI code in characters 1 to 4, OKPO in characters 5 to
                    ' 14. A name starting "0512" followed by "0001234567" gives DPI 512 and OKPO
                    ' 1234567.
                    If Len(ifile) = 47 AndAlso Mid(ifile, Len(ifile) - 3, 4) = ".xml" Then
                        ' A box is filled only while it holds zero. A conversion failure on the
                        ' box or on the name part falls into the empty Catch, and the next file is
                        ' tried.
                        If CLng(TextBoxOKPO.Text) = 0 Then
                            TextBoxOKPO.Text = CLng(Mid(ifile, 5, 10))
                        End If
                        If CInt(TextBoxDPI.Text) = 0 Then
                            TextBoxDPI.Text = CInt(Mid(ifile, 1, 4))
                        End If
                        ' The loop stops at the first matching name, so the order GetFiles returns
                        ' decides which file is used.
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub
#End Region

#Region "Проверка введенных значений В ТЕКСТБОКСАХ При потере фокуса"
    ''' <summary>
    ''' Rejects a value outside its range, or one that is not a number, and returns focus to the
    ''' box.
    ''' </summary>
    Private Sub TextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxNomer.Leave, TextBoxYear.Leave, TextBoxNomer3.Leave, TextBoxNomer2.Leave, TextBoxNomerDod5.Leave, TextBoxMonth.Leave
        Dim MinMon As Integer = 1, MaxMon As Integer = 99

        ' The month box accepts 1 to 12 in month mode and 1 to 4 (a quarter) otherwise. The year
        ' box accepts the current year minus 10 up to the current year plus 1. The register-number
        ' boxes accept 1 to 99.
        If sender.Equals(TextBoxMonth) Then
            If ListBoxMesKv.SelectedIndex = 0 Then
                MaxMon = 12
            Else
                MaxMon = 4
            End If
        ElseIf sender.Equals(TextBoxYear) Then
            MinMon = Year(Today()) - 10
            MaxMon = Year(Today()) + 1
        End If

        Try

            ' sender is typed Object, so Text is resolved at run time. Non-numeric text makes CInt
            ' throw, and the Catch shows the same message.
            If (CInt(sender.Text) < MinMon) Or (CInt(sender.Text) > MaxMon) Then
                MsgBox("Введіть число від " & MinMon & " до " & MaxMon, , "Помилка")
                sender.Focus()
            End If

        Catch ex As Exception
            MsgBox("Введіть число від " & MinMon & " до " & MaxMon, , "Помилка")
            sender.Focus()
        End Try

    End Sub


    ''' <summary>
    ''' Range checks for the two code boxes. Double is used because a 10-digit OKPO value exceeds
    ''' Integer.
    ''' </summary>
    Private Sub TextBoxKod_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxDPI.Leave, TextBoxOKPO.Leave
        Dim MinMon As Double = 100.0, MaxMon As Double = 9999.0
        Dim ViswTextu As String = "ДПІ (від 3 до 4 знаків: 2-регіон, 2-район)"

        ' OKPO must be between 100000 and 9999999999, that is 6 to 10 digits. DPI must be between
        ' 100 and 9999.
        If sender.Equals(TextBoxOKPO) Then
            ViswTextu = "ЄРДПОУ (від 6 до 10 знаків)"
            MinMon = 100000
            MaxMon = 9999999999
        End If

        Try

            If (CDbl(sender.Text) < MinMon) Or (CDbl(sender.Text) > MaxMon) Then
                MsgBox("Введіть коректний код " & ViswTextu, , "Помилка")
                sender.Focus()
            End If

        Catch ex As Exception
            MsgBox("Введіть коректний код " & ViswTextu, , "Помилка")
            sender.Focus()
        End Try

    End Sub
#End Region

#Region "При нажатии ЭНТЕР на TextBoxNomerDoc, TextBoxMes, TextBoxDeklarPeriod переходить в следующий"
    ''' <summary>
    ''' Moves focus on Enter according to the sender's TabIndex, because the KeyPress handler
    ''' swallows the Enter character.
    ''' </summary>
    Private Sub TextBox_KeyDown(ByVal sender As Windows.Forms.Control, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxNomer.KeyDown, TextBoxYear.KeyDown, TextBoxNomer3.KeyDown, TextBoxNomer2.KeyDown, TextBoxNomerDod5.KeyDown, TextBoxMonth.KeyDown, TextBoxOKPO.KeyDown, TextBoxDPI.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Tab index of the next stop. A box with TabIndex 4, for example, gives 5 and sends
            ' focus to TextBoxNomer.
            Dim NTabTextBox As Double = sender.TabIndex + 1
            Dim FlagGrt As Boolean = False
            If FlagGrt = True Then
                Dim c As Control
                For Each c In Me.PanelOPZ.Controls
                    If (NTabTextBox < 9) And (c.TabIndex = NTabTextBox) Then
                        sender = c
                        c.Focus()
                    ElseIf NTabTextBox = 9 Then
                        ButtonDo.Focus()
                    End If
                Next
            Else
                ' Fixed mapping from next tab index to control. Index 3 has no target, so Enter
                ' there leaves focus where it is.
                If NTabTextBox = 1 Then
                    TextBoxDPI.Focus()
                End If
                If NTabTextBox = 2 Then
                    TextBoxMonth.Focus()
                End If
                If NTabTextBox = 4 Then
                    TextBoxYear.Focus()
                End If
                If NTabTextBox = 5 Then
                    TextBoxNomer.Focus()
                End If
                ' In quarter mode, indexes 6 to 8 walk through the second and third register
                ' numbers and then the output number. In month mode, index 6 goes straight to the
                ' output number.
                If ListBoxMesKv.SelectedIndex = 1 Then
                    If NTabTextBox = 6 Then
                        TextBoxNomer2.Focus()
                    End If
                    If NTabTextBox = 7 Then
                        TextBoxNomer3.Focus()
                    End If
                    If NTabTextBox = 8 Then
                        TextBoxNomerDod5.Focus()
                    End If
                Else
                    If NTabTextBox = 6 Then
                        TextBoxNomerDod5.Focus()
                    End If
                End If
                ' Index 9 reaches the button, so a final Enter followed by a click or Space starts
                ' the build.
                If NTabTextBox = 9 Then
                    ButtonDo.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the Enter character as handled so the text box does not process it; KeyDown does the
    ''' focus change.
    ''' </summary>
    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxNomer.KeyPress, TextBoxNomer2.KeyPress, TextBoxNomer3.KeyPress, TextBoxNomerDod5.KeyPress, TextBoxMonth.KeyPress, TextBoxYear.KeyPress, TextBoxOKPO.KeyPress, TextBoxDPI.KeyPress
        If e.KeyChar = Chr(13) Then
            e.Handled = True
        End If
    End Sub
#End Region

#Region "Код, обрабатывающий выбо Месяц-Квартал"
    ''' <summary>
    ''' Quarter-mode display logic, shared by the load and the change handlers.
    ''' </summary>
    Private Sub ViborKvartal()
        If ListBoxMesKv.Text = "місяць" Then Exit Sub
        ' Select Case converts the box text to a number for these comparisons. Months 5 to 12
        ' become their quarter, for example 8 becomes 3 and 11 becomes 4. Values 1 to 4 are left
        ' unchanged because they are already valid quarters.
        Select Case TextBoxMonth.Text
            Case 5
                TextBoxMonth.Text = 2
            Case 6
                TextBoxMonth.Text = 2
            Case 7
                TextBoxMonth.Text = 3
            Case 8
                TextBoxMonth.Text = 3
            Case 9
                TextBoxMonth.Text = 3
            Case 10
                TextBoxMonth.Text = 4
            Case 11
                TextBoxMonth.Text = 4
            Case 12
                TextBoxMonth.Text = 4
        End Select

        ' When the quarter is built from monthly registers, the three labels name the first,
        ' second and third month of the chosen quarter. Each label sits beside the register number
        ' of that month.
        If CheckBoxFromMes.Checked = True Then
            Select Case TextBoxMonth.Text
                Case 1 'січень
                    LabelMon1.Text = "№ реєстра (звітний) у січні:"
                    LabelMon2.Text = "лютому"
                    LabelMon3.Text = "березні"
                Case 2 'квітень
                    LabelMon1.Text = "№ реєстра (звітний) у квітні:"
                    LabelMon2.Text = "травні"
                    LabelMon3.Text = "червні"
                Case 3 'липень
                    LabelMon1.Text = "№ реєстра (звітний) у липні:"
                    LabelMon2.Text = "серпні"
                    LabelMon3.Text = "вересні"
                Case 4 'жовтень
                    LabelMon1.Text = "№ реєстра (звітний) у жовтні:"
                    LabelMon2.Text = "листопаді"
                    LabelMon3.Text = "грудні"
                Case Else
                    LabelMon1.Text = "№ реєстра (звітний) у періоді:"
                    LabelMon2.Text = ""
                    LabelMon3.Text = ""
            End Select
        Else
            LabelMon1.Text = "№ реєстра (звітний) у періоді:"
        End If
        ' The second and third register inputs exist only for the three-month mode. CheckBoxDoKv
        ' is hidden here but never shown by this method.
        If CheckBoxFromMes.Checked = True Then
            LabelMon2.Visible = True
            LabelMon3.Visible = True
            TextBoxNomer2.Visible = True
            TextBoxNomer3.Visible = True
        Else
            LabelMon2.Visible = False
            LabelMon3.Visible = False
            TextBoxNomer2.Visible = False
            TextBoxNomer3.Visible = False
            CheckBoxDoKv.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Switching between a quarterly source and monthly sources changes which inputs and labels
    ''' apply.
    ''' </summary>
    Private Sub CheckBoxFromMes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxFromMes.CheckedChanged
        ViborKvartal()
    End Sub

    ''' <summary>
    ''' Branches on the item text "місяць", so renaming that item changes the behaviour. Month mode
    ''' hides every quarter-only input; quarter mode shows the source checkbox and lets ViborKvartal
    ''' set the rest.
    ''' </summary>
    Private Sub ListBoxMesKv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxMesKv.SelectedIndexChanged
        If ListBoxMesKv.Text = "місяць" Then
            LabelMon1.Text = "№ реєстра (звітний) у періоді:"
            LabelMon2.Visible = False
            LabelMon3.Visible = False
            LabelMesKv.Text = "місяць:"
            TextBoxNomer2.Visible = False
            TextBoxNomer3.Visible = False
            CheckBoxFromMes.Visible = False
            CheckBoxDoKv.Visible = False
        Else
            LabelMon1.Text = "№ реєстра (звітний) у періоді:"
            LabelMesKv.Text = "квартал:"
            CheckBoxFromMes.Visible = True
            ViborKvartal()
        End If
    End Sub

#End Region

#Region "Закрывает ListMesKv.DropDown, если кликнули по одному из Items (по нему и так ничего не выбрали)"
    ''' <summary>
    ''' Flips the selection on each mouse capture change: index 1 becomes 0, and any other index
    ''' becomes 1. The change raises SelectedIndexChanged, which reconfigures the form.
    ''' </summary>
    Private Sub ListBoxMesKv_MouseCaptureChanged(sender As Object, e As EventArgs) Handles ListBoxMesKv.MouseCaptureChanged
        If ListBoxMesKv.SelectedIndex = 1 Then
            ListBoxMesKv.SelectedIndex = 0
        Else
            ListBoxMesKv.SelectedIndex = 1
        End If
    End Sub
#End Region

#Region "Нажатие создать Реестр по указанным параметрам"
    ''' <summary>
    ''' Inputs are written to My.Settings before the build, so they persist even if the build fails.
    ''' A conversion error, such as text in a numeric setting, jumps to L1, which shows the message
    ''' and then leaves through Resume L0.
    ''' </summary>
    Private Sub ButtonDo_Click(sender As Object, e As EventArgs) Handles ButtonDo.Click
        On Error GoTo L1
        My.Settings.Nomer = TextBoxNomer.Text
        My.Settings.Nomer2 = TextBoxNomer2.Text
        My.Settings.Nomer3 = TextBoxNomer3.Text
        My.Settings.NomerDod5 = TextBoxNomerDod5.Text
        My.Settings.KodOKPO = CDbl(TextBoxOKPO.Text)
        My.Settings.KodDPI = CDbl(TextBoxDPI.Text)
        My.Settings.Mon = TextBoxMonth.Text
        My.Settings.Yar = TextBoxYear.Text
        My.Settings.DirOPZ = LabelDir.Text
        My.Settings.IndexListBoxMesKv = ListBoxMesKv.SelectedIndex

        My.Settings.SortTIN = CheckBoxSort.Checked

        Telo_Program()
L0:
        Exit Sub
L1:
        MsgBox(Err.Description)
        Resume L0
    End Sub

#End Region

#Region "Функция, которая меняет запятую на точку"
    ''' <summary>
    ''' Format writes the current culture's decimal separator, but the XML output, and Val when it
    ''' later re-reads these strings, need a point. For example "1234,50" becomes "1234.50", and a
    ''' string without a comma comes back unchanged. Only the first comma is replaced, which is
    ''' enough because the formats used here have no group separators.
    ''' </summary>
    Private Function Change_Point(ByVal TekZn)
        Dim Zap As Integer
        Zap = InStr(1, TekZn, ",", vbTextCompare)
        If Zap > 0 Then
            TekZn = Mid(TekZn, 1, Zap - 1) & "." & Mid(TekZn, Zap + 1, Len(TekZn))
        End If
        Change_Point = TekZn
    End Function

#End Region

#Region "ФУНКЦИЯ СОРТИРОВКИ"
    ''' <summary>
    ''' Returns the slot to write as output row ZnacPoUmol. With sorting unchecked it returns
    ''' ZnacPoUmol itself, so groups come out in the order they were first met.
    ''' </summary>
    Private Function Sort_Array(ByVal Massiv, ByVal RazmerZoniMassiva, ByVal ZnacPoUmol, ByVal TypeSTRorVAL) 'Для сортировки массива. В нее передаем Массив, его фактический размер и сортируемое значение
        Dim IndexSort As Integer = ZnacPoUmol
        If CheckBoxSort.Checked = True Then
            ' ArraySortCislo has 10001 slots, and the unfilled ones hold zero. After Array.Sort,
            ' the RazmerZoniMassiva + 1 real keys, when positive, fill the top slots. Example:
            ' keys 30, 10 and 20 in slots 0 to 2 with RazmerZoniMassiva = 2 sort to slots 9998 to
            ' 10000. Row 0 then reads slot 10000 - 2 + 0 = 9998, which holds key 10.
            IndexSort = RazmerArrays - RazmerZoniMassiva + ZnacPoUmol
            If TypeSTRorVAL = "VAL" Then
                ' Finds the group slot whose stored key equals the key of that rank. In the
                ' example above, key 10 leads to slot 1. When keys are equal, IndexOf returns the
                ' first matching slot.
                IndexSort = Array.IndexOf(Massiv, Val(ArraySortCislo(IndexSort)))
            Else
                IndexSort = Array.IndexOf(Massiv, CStr(ArraySortCislo(IndexSort)))
            End If
        End If
        Sort_Array = IndexSort
    End Function

#End Region

#Region "Очищение переменных"
    ''' <summary>
    ''' Reallocates all work arrays and resets the signature lines to their defaults. Grouping
    ''' uses LastIndexOf over the whole key arrays, so stale keys would otherwise merge with new
    ''' rows.
    ''' </summary>
    Public Sub ClearPeremens()
        'Стираем прошлый раз созданный массив
        indT1 = 0 : indT2 = 0 : indT3 = 0
        ' The offsets go back to zero so that row numbers in the next source file start from their
        ' own ROWNUM.
        RjdT1 = 0 : RjdT2 = 0 : RjdT3 = 0
        RjdA1 = 0 : RjdA2 = 0
        AllSum = 0 : AllPDV = 0
        SumInsi = 0 : SumInsiPDV = 0
        ' Each output takes its signature lines from its own source header; otherwise the HBUH
        ' line falls back to the nil element.
        FIO_Boss = "" : FIO_Buch = "<HBUH xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"

        Array1Kod = Nothing : Array1Tip = Nothing : Array1Sum = Nothing : Array1PDV = Nothing
        Array1Znac = Nothing : Array1Sort = Nothing : Array1Suma = Nothing : Array1SumaPDV = Nothing

        Array2Kod = Nothing : Array2Mon = Nothing : Array2Yar = Nothing
        Array2Tip = Nothing : Array2Sum = Nothing : Array2PDV = Nothing : Array2SumNo = Nothing : Array2PDVNo = Nothing
        Array2Znac = Nothing : Array2Sort = Nothing : Array2Suma = Nothing : Array2SumaPDV = Nothing

        Array3Kod = Nothing : Array3Sort = Nothing : Array3Copy = Nothing : Array3Suma = Nothing : Array3PDV = Nothing
        Array3Mon = Nothing : Array3Yar = Nothing : Array3Znac = Nothing

        ' ArraySortCislo is not reallocated here; ZanosInReestr rebuilds it before every table.
        Array1Kod = New String(RazmerArrays) {}
        Array1Sort = New Double(RazmerArrays) {}
        Array1Tip = New String(RazmerArrays) {}
        Array1Sum = New Double(RazmerArrays) {}
        Array1PDV = New Double(RazmerArrays) {}
        Array1Znac = New String(RazmerArrays) {}
        Array1Suma = New Double(RazmerArrays) {}
        Array1SumaPDV = New Double(RazmerArrays) {}

        Array2Kod = New String(RazmerArrays) {}
        Array2Sort = New Double(RazmerArrays) {}
        Array2Mon = New Byte(RazmerArrays) {}
        Array2Yar = New Integer(RazmerArrays) {}
        Array2Tip = New String(RazmerArrays) {}
        Array2Sum = New Double(RazmerArrays) {}
        Array2PDV = New Double(RazmerArrays) {}
        Array2SumNo = New Double(RazmerArrays) {}
        Array2PDVNo = New Double(RazmerArrays) {}
        Array2Znac = New String(RazmerArrays) {}
        Array2Suma = New Double(RazmerArrays) {}
        Array2SumaPDV = New Double(RazmerArrays) {}

        Array3Kod = New String(RazmerArrays) {}
        Array3Sort = New Double(RazmerArrays) {}
        Array3Copy = New Double(RazmerArrays) {}
        Array3Mon = New Byte(RazmerArrays) {}
        Array3Yar = New Integer(RazmerArrays) {}
        Array3Znac = New String(RazmerArrays) {}
        Array3Suma = New Double(RazmerArrays) {}
        Array3PDV = New Double(RazmerArrays) {}

    End Sub

#End Region

#Region "Шапка электронного реестра"
    ''' <summary>
    ''' Called once per source line. It rewrites header lines for the current schema, copies them to
    ''' the output while the header is being read, keeps the signature lines, and injects a
    ''' generated block at HNAME. Each test looks at StrText as it stands after the replacements
    ''' before it.
    ''' </summary>
    Public Sub Obrabotka_ShapkaReestr()
        If ThisSchemaName = Schema Then
            ' The root element line is replaced whole, so any attribute of the source root is
            ' dropped in favour of the schema location chosen by ThisSchemaName.
            If InStr(1, StrText, "<DECLAR xmlns:xsi", vbTextCompare) > 0 Then StrText = "<DECLAR xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:noNamespaceSchemaLocation=" & Chr(34) & "J0215102.xsd" & Chr(34) & ">"
            If InStr(1, StrText, "<C_DOC_SUB>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_SUB>151</C_DOC_SUB>")

        ElseIf ThisSchemaName = SchemaFOP Then
            If InStr(1, StrText, "<DECLAR xmlns:xsi", vbTextCompare) > 0 Then StrText = "<DECLAR xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:noNamespaceSchemaLocation=" & Chr(34) & "F0215102.xsd" & Chr(34) & ">"
            If InStr(1, StrText, "<C_DOC_SUB>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_SUB>151</C_DOC_SUB>")

        ElseIf ThisSchemaName = SchemaPererPred Then
            If InStr(1, StrText, "<DECLAR xmlns:xsi", vbTextCompare) > 0 Then StrText = "<DECLAR xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:noNamespaceSchemaLocation=" & Chr(34) & "J0285103.xsd" & Chr(34) & ">"
            If InStr(1, StrText, "<C_DOC_SUB>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_SUB>851</C_DOC_SUB>")

        ElseIf ThisSchemaName = SchemaSpec Then
            If InStr(1, StrText, "<DECLAR xmlns:xsi", vbTextCompare) > 0 Then StrText = "<DECLAR xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:noNamespaceSchemaLocation=" & Chr(34) & "J0294202.xsd" & Chr(34) & ">"
            If InStr(1, StrText, "<C_DOC_SUB>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_SUB>942</C_DOC_SUB>")

        Else
            If InStr(1, StrText, "<DECLAR xmlns:xsi", vbTextCompare) > 0 Then StrText = "<DECLAR xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34) & " xsi:noNamespaceSchemaLocation=" & Chr(34) & "J0209202.xsd" & Chr(34) & ">"
            If InStr(1, StrText, "<C_DOC_SUB>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_SUB>092</C_DOC_SUB>")
        End If

        ' The FOP output gets F02 as its document code, and every other schema gets J02.
        If ThisSchemaName = SchemaFOP Then
            If InStr(1, StrText, "<C_DOC>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC>F02</C_DOC>")
        Else
            If InStr(1, StrText, "<C_DOC>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC>J02</C_DOC>")
        End If

        'Версия Шапки
        If ThisSchemaName = SchemaPererPred Then
            ' The document version is 4 for the PererPred schema and 3 for the others.
            If InStr(1, StrText, "<C_DOC_VER>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_VER>4</C_DOC_VER>")
        Else
            If InStr(1, StrText, "<C_DOC_VER>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_VER>3</C_DOC_VER>")
        End If

        ' When a quarter is built from three monthly registers, the period month becomes the last
        ' month of the quarter (Mont3, for example 6 for quarter 2) and the period type becomes 2.
        If IsFromMesKv = True Then
            If InStr(1, StrText, "<PERIOD_MONTH>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<PERIOD_MONTH>" & Mont3 & "</PERIOD_MONTH>")
            If InStr(1, StrText, "<PERIOD_TYPE>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<PERIOD_TYPE>2</PERIOD_TYPE>")
        End If

        ' Taken from the output number box; Val turns empty or non-numeric text into 0.
        If InStr(1, StrText, "<C_DOC_CNT>", vbTextCompare) > 0 Then StrText = ("" & Chr(9) & Chr(9) & "<C_DOC_CNT>" & Val(TextBoxNomerDod5.Text) & "</C_DOC_CNT>")
        ' HBOS and HFO both land in FIO_Boss, so if both appear, the later line wins.
        If InStr(1, StrText, "<HBOS>", vbTextCompare) > 0 Then FIO_Boss = StrText
        If InStr(1, StrText, "<HFO>", vbTextCompare) > 0 Then FIO_Boss = StrText
        If InStr(1, StrText, "<HBUH>", vbTextCompare) > 0 Then FIO_Buch = StrText
        ' The write comes before the DECLARBODY test, so the line opening the body is still
        ' copied. Body lines after it reach the output only through the HNAME block and the HNPDV
        ' and HNSPDV tests below.
        If IsBody = False Then FileDodatok5.WriteLine(StrText)
        If InStr(1, StrText, "DECLARBODY", vbTextCompare) > 0 Then IsBody = True

        ' The HNAME line triggers a generated block written before the original HNAME line. The
        ' block holds HZ, HSG for the SH schema, HPV for the SH and Spec schemas, the year, the
        ' month or quarter, and a nil HZYP. HTIN is written after the HNAME line.
        If InStr(1, StrText, "HNAME", vbTextCompare) > 0 Then
            StrText = "" & Chr(9) & Chr(9) & "<HZ>" & 1 & "</HZ>"
            FileDodatok5.WriteLine(StrText)

            If ThisSchemaName = SchemaSH Then
                StrText = "" & Chr(9) & Chr(9) & "<HSG>" & 1 & "</HSG>"
                FileDodatok5.WriteLine(StrText)
            End If

            If ThisSchemaName = SchemaSH Or ThisSchemaName = SchemaSpec Then
                StrText = "" & Chr(9) & Chr(9) & "<HPV>" & 100 & "</HPV>"
                FileDodatok5.WriteLine(StrText)
            End If

            StrText = "" & Chr(9) & Chr(9) & "<HZY>" & TextBoxYear.Text & "</HZY>"
            FileDodatok5.WriteLine(StrText)

            ' Month mode writes HZM with Mont. Otherwise HZKV is written with the quarter number
            ' from the month box.
            If IsFromMesMes = True Then
                StrText = "" & Chr(9) & Chr(9) & "<HZM>" & Mont & "</HZM>"
            Else
                StrText = "" & Chr(9) & Chr(9) & "<HZKV>" & TextBoxMonth.Text & "</HZKV>"
            End If
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<HZYP xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            ' StrText has been overwritten by the generated tags, so the HNAME line is taken from
            ' s.
            StrText = s
            FileDodatok5.WriteLine(StrText)

            ' Val removes leading zeros first, so the length counts the digits of the number.
            ' 1234567 is padded to "01234567", while a 9- or 10-digit code is written as it is.
            If Len(CStr(Val(TextBoxOKPO.Text))) > 8 Then
                StrText = "" & Chr(9) & Chr(9) & "<HTIN>" & Val(TextBoxOKPO.Text) & "</HTIN>"
            Else
                StrText = "" & Chr(9) & Chr(9) & "<HTIN>" & Format(Val(TextBoxOKPO.Text), "00000000") & "</HTIN>"
            End If
            FileDodatok5.WriteLine(StrText)

            ' Only the base schema gets these four nil tags, written right after HTIN.
            If ThisSchemaName = Schema Then
                StrText = "" & Chr(9) & Chr(9) & "<HDDGVSD xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
                FileDodatok5.WriteLine(StrText)
                StrText = "" & Chr(9) & Chr(9) & "<HNDGVSD xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
                FileDodatok5.WriteLine(StrText)
                StrText = "" & Chr(9) & Chr(9) & "<HDDGVUM xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
                FileDodatok5.WriteLine(StrText)
                StrText = "" & Chr(9) & Chr(9) & "<HNDGVUM xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
                FileDodatok5.WriteLine(StrText)
            End If

        End If

        ' After the HNAME block StrText holds a generated line, so these tests copy only source
        ' lines carrying HNPDV or HNSPDV, and they copy them even inside the body.
        If InStr(1, StrText, "HNPDV", vbTextCompare) > 0 Then FileDodatok5.WriteLine(StrText)
        If InStr(1, StrText, "HNSPDV", vbTextCompare) > 0 Then FileDodatok5.WriteLine(StrText)
        'Конец Шапки
    End Sub

#End Region

#Region "Обработка создаваемого отчета по ПН "
    ''' <summary>
    ''' Parses table cells from the current line into Array1 (tags T1RX...) and Array2 (tags
    ''' T2RX...). Each cell is addressed by its ROWNUM plus the offset of the file being read.
    ''' </summary>
    Private Sub Obrabotka_FailReestr()
        '1-ЫЙ РАЗДЕЛ, 5.1 ПРОДАЖА С НУЛЕВОЙ СТАВКОЙ ПДВ
        If InStr(1, StrText, "T1RX", vbTextCompare) > 0 Then

            ' Columns the output does not use are ignored. InStr looks for a substring, so the G1
            ' test also catches G10, G11 and G12.
            If InStr(1, StrText, "T1RXXXXG1", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG2", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG3", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG5", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG7", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG10", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG11", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T1RXXXXG12", vbTextCompare) > 0 Then
                Exit Sub
            End If

            ' Example: for <T1RXXXXG8 ROWNUM="3">150.00</T1RXXXXG8>, skipping past the '=' and the
            ' quote leaves 3">150.00</T1RXXXXG8>.
            TekZn = Mid(StrText, InStr(1, StrText, "=", vbTextCompare) + 2, Len(StrText))
            ' A nil cell such as <T1RXXXXG6 xsi:nil="true" ROWNUM="3"/> gives true" ROWNUM="3"/>
            ' here. Dropping the 14 characters before the row number leaves 3"/>. This depends on
            ' the attribute order shown. A nil code becomes "0", and nil amounts become 0.
            If InStr(1, StrText, "true", vbTextCompare) > 0 Then 'Проверка пустой строки(true) в ОКОАНЕ и удаление ее из программы
                TekZn = Mid(TekZn, 15, Len(TekZn))
                Rjd = Val(Mid(TekZn, 1, InStr(1, TekZn, Chr(34), vbTextCompare) - 1)) + RjdA1
                If InStr(1, StrText, "T1RXXXXG6", vbTextCompare) > 0 Then Array1Kod(Rjd) = "0"
                If InStr(1, StrText, "T1RXXXXG8", vbTextCompare) > 0 Then Array1Sum(Rjd) = 0
                If InStr(1, StrText, "T1RXXXXG9", vbTextCompare) > 0 Then Array1PDV(Rjd) = 0
            Else
                ' In the example this keeps 3">150.00.
                TekZn = Mid(TekZn, 1, InStr(1, TekZn, "<", vbTextCompare) - 1) 'Беру данные до ("<") закрытие тега (T1RXXXXG6, T1RXXXXG8...)
                ' Row 3 plus RjdA1. With 40 rows already read from the first month file, the row
                ' lands in slot 43.
                Rjd = Val(Mid(TekZn, 1, InStr(1, TekZn, Chr(34), vbTextCompare) - 1)) + RjdA1 'Беру номер строки позиция == (Chr(34)) и прибабатываю к ней значение предыдущего
                ' Skipping the quote and the '>' leaves the value, 150.00 in the example.
                TekZn = Mid(TekZn, InStr(1, TekZn, Chr(34), vbTextCompare) + 2, Len(TekZn))
                ' The type cell also resets the code to "0", so a row without a G6 cell groups
                ' under code 0. For the same row, G4 must come before G6, or G6's code would be
                ' overwritten.
                If InStr(1, StrText, "T1RXXXXG4", vbTextCompare) > 0 Then
                    Array1Tip(Rjd) = TekZn
                    Array1Kod(Rjd) = "0"
                End If
                If InStr(1, StrText, "T1RXXXXG6", vbTextCompare) > 0 Then Array1Kod(Rjd) = TekZn
                ' Val reads only a point as the decimal separator; a comma would end the number.
                If InStr(1, StrText, "T1RXXXXG8", vbTextCompare) > 0 Then Array1Sum(Rjd) = Val(TekZn)
                If InStr(1, StrText, "T1RXXXXG9", vbTextCompare) > 0 Then Array1PDV(Rjd) = Val(TekZn)
            End If
            ' Tracks the highest slot, so ZanosInReestr visits every slot from 1 up to it,
            ' including slots no line filled.
            If Rjd > RjdT1 Then RjdT1 = Rjd
        End If

        '2-ОЙ РАЗДЕЛ, 10.1 НАКОПИТЕЛЬНЫЕ СУММЫ ПДВ, УПЛАЧЕНГО ПЛАТЕЛЬЩИКАМИ - СПЕЦРЕЖИМНИКАМИ
        If InStr(1, StrText, "T2RX", vbTextCompare) > 0 Then

            ' Unused second-table columns are ignored, and so is every nil cell. A nil cell
            ' therefore neither raises RjdT2 nor stores anything, and its slot keeps zero or
            ' Nothing.
            If InStr(1, StrText, "T2RXXXXG2", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG4", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG6", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG8", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG11", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG12", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG15", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "T2RXXXXG16", vbTextCompare) > 0 Then
                Exit Sub
            ElseIf InStr(1, StrText, "true", vbTextCompare) > 0 Then
                Exit Sub
            Else
                ' Same extraction as for the first table: row number up to the quote, value after
                ' the quote and '>'.
                TekZn = Mid(StrText, InStr(1, StrText, "=", vbTextCompare) + 2, Len(StrText))
                TekZn = Mid(TekZn, 1, InStr(1, TekZn, "<", vbTextCompare) - 1)
                Rjd = Val(Mid(TekZn, 1, InStr(1, TekZn, Chr(34), vbTextCompare) - 1)) + RjdA2
                TekZn = Mid(TekZn, InStr(1, TekZn, Chr(34), vbTextCompare) + 2, Len(TekZn))
                ' Raised before the column tests, so a row that only has cells without a stored
                ' column still counts in the loop range.
                If Rjd > RjdT2 Then RjdT2 = Rjd
                ' The value's characters 3 and 4 are read as the month and characters 5 to 8 as
                ' the year, as in a DDMMYYYY value.
                If InStr(1, StrText, "T2RXXXXG3D", vbTextCompare) > 0 Then
                    Array2Mon(Rjd) = Val(Mid(TekZn, 3, 2))
                    Array2Yar(Rjd) = Val(Mid(TekZn, 5, 4))
                End If
                ' As in the first table, the type cell resets the code to "0" and relies on G7
                ' coming after it for the same row.
                If InStr(1, StrText, "T2RXXXXG5", vbTextCompare) > 0 Then
                    Array2Tip(Rjd) = TekZn
                    Array2Kod(Rjd) = "0"
                End If
                If InStr(1, StrText, "T2RXXXXG7", vbTextCompare) > 0 Then Array2Kod(Rjd) = TekZn
                If InStr(1, StrText, "T2RXXXXG9", vbTextCompare) > 0 Then Array2Sum(Rjd) = Val(TekZn)
                If InStr(1, StrText, "T2RXXXXG10", vbTextCompare) > 0 Then Array2PDV(Rjd) = Val(TekZn)
                If InStr(1, StrText, "T2RXXXXG13", vbTextCompare) > 0 Then Array2SumNo(Rjd) = Val(TekZn)
                If InStr(1, StrText, "T2RXXXXG14", vbTextCompare) > 0 Then Array2PDVNo(Rjd) = Val(TekZn)
            End If
        End If

        Exit Sub
        MsgBox(Err.Description)
        Resume L1
L1:

    End Sub

#End Region

#Region "Занос в созданный отчет из считанного xml"
    ''' <summary>
    ''' Turns the parsed rows into the output tables, then writes the signature lines and closes the
    ''' output. It appends to FileDodatok5, so it must run after every source line of that output
    ''' has passed through both Obrabotka methods.
    ''' </summary>
    Public Sub ZanosInReestr()
        Dim IndSort As Integer

        '1-ЫЙ РАЗДЕЛ, 5.1 ПРОДАЖА С НУЛЕВОЙ СТАВКОЙ ПДВ
        ArraySortCislo = Nothing
        ' Fresh key array for the first table; unused slots stay zero, as Sort_Array expects.
        ArraySortCislo = New Double(RazmerArrays) {}
        indT1 = -1
        ' Rows of type "РК", "РКР" or any type ending in "У" have their amounts zeroed, which
        ' drops them at the zero-sum test below.
        For Rjd = 1 To RjdT1
            If Array1Tip(Rjd) = "РК" Then
                Array1Sum(Rjd) = 0
                Array1PDV(Rjd) = 0
            End If
            If Array1Tip(Rjd) = "РКР" Then
                Array1Sum(Rjd) = 0
                Array1PDV(Rjd) = 0
            End If
            If Mid(Array1Tip(Rjd), Len(Array1Tip(Rjd)), 1) = "У" Then
                Array1Sum(Rjd) = 0
                Array1PDV(Rjd) = 0
            End If
            ' A row whose sum is zero forms no group, even when its PDV is non-zero.
            If Array1Sum(Rjd) = 0 Then GoTo L2
            ' The key is the code passed through Val and then stored as a string, so "00123" and
            ' "123" merge. Example: rows with code 123 and sum 100 and code 0123 and sum 50 make
            ' one group with sum 150.
            TekZn = Val(Array1Kod(Rjd))
            ' LastIndexOf scans the whole key array, which is why ClearPeremens reallocates the
            ' arrays before each output.
            ind = Array.LastIndexOf(Array1Znac, TekZn)
            If ind >= 0 Then
                Array1Suma(ind) += Array1Sum(Rjd)
                Array1SumaPDV(ind) += Array1PDV(Rjd)
            Else
                ' Compaction in place is possible because indT1 starts at -1 and grows at most
                ' once per row from 1 upward. It therefore stays at or below Rjd - 1, and only
                ' rows already read get overwritten.
                indT1 += 1
                Array1Znac(indT1) = TekZn
                Array1INN(Rjd) = Array1Kod(Rjd)
                ArraySortCislo(indT1) = Val(Array1Kod(Rjd))
                If CheckBoxSort.Checked Then Array1Sort(indT1) = ArraySortCislo(indT1)
                Array1Kod(indT1) = Array1Kod(Rjd)
                Array1Suma(indT1) = Array1Sum(Rjd)
                Array1SumaPDV(indT1) = Array1PDV(Rjd)
            End If
L2:     Next
        ' Sorts the keys so that Sort_Array can map each output position to a group.
        Array.Sort(ArraySortCislo)
        RjdT1 = Rjd - 1

        '2-ОЙ РАЗДЕЛ, 10.1 НАКОПИТЕЛЬНЫЕ СУММЫ ПДВ
        'Строка 010
        If indT1 < 0 Then 'Проверка на случай если .xml строка 010 пустая
            ' With no groups, the R001 and R010 cells are written as nil and the table rows are
            ' omitted.
            StrText = "" & Chr(9) & Chr(9) & "<R001G3 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R001G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R010G3 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R010G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
        Else
            'Строка 010 G2
            NomZp = 0
            For Rjd = 0 To indT1
                ' Only groups with a positive code are numbered, through NomZp. The G3 and G4
                ' passes below apply the same test, so the three columns stay aligned and have no
                ' gaps.
                IndSort = Sort_Array(Array1Sort, indT1, Rjd, "VAL")
                TekZn = Array1Kod(IndSort)
                If Val(TekZn) > 0 Then
                    NomZp = NomZp + 1
                    StrText = "" & Chr(9) & Chr(9) & "<T1RXXXXG2 ROWNUM=" & Chr(34) & NomZp & Chr(34) & ">" & TekZn & "</T1RXXXXG2>"
                    FileDodatok5.WriteLine(StrText)
                End If
            Next

            'Строка 010 G3
            AllSum = 0 : AllPDV = 0 : SumInsi = 0 : SumInsiPDV = 0
            NomZp = 0
            For Rjd = 0 To indT1
                IndSort = Sort_Array(Array1Sort, indT1, Rjd, "VAL")
                ' AllSum takes every group. Groups with a code that is not positive go into
                ' SumInsi and SumInsiPDV instead of a table row.
                AllSum = AllSum + Array1Suma(IndSort)
                If Val(Array1Kod(IndSort)) > 0 Then
                    NomZp = NomZp + 1
                    ' "#0.00#" gives at least two and at most three decimals: 1234.5 becomes
                    ' "1234.50" and 2.125 stays "2.125".
                    TekZn = Format(Array1Suma(IndSort), "#0.00#")
                    TekZn = Change_Point(TekZn)
                    StrText = "" & Chr(9) & Chr(9) & "<T1RXXXXG3 ROWNUM=" & Chr(34) & NomZp & Chr(34) & ">" & TekZn & "</T1RXXXXG3>"
                    FileDodatok5.WriteLine(StrText)
                Else
                    SumInsi += Array1Suma(IndSort)
                    SumInsiPDV += Array1SumaPDV(IndSort)
                End If
            Next
            'Строка 010 G4
            NomZp = 0
            For Rjd = 0 To indT1
                IndSort = Sort_Array(Array1Sort, indT1, Rjd, "VAL")
                If Val(Array1Kod(IndSort)) > 0 Then
                    NomZp = NomZp + 1
                    TekZn = Format(Array1SumaPDV(IndSort), "#0.00#")
                    TekZn = Change_Point(TekZn)
                    ' Adds the printed, rounded value (read back after Change_Point, because Val
                    ' needs a point), whereas AllSum adds the raw amounts.
                    AllPDV = AllPDV + Val(TekZn)
                    StrText = "" & Chr(9) & Chr(9) & "<T1RXXXXG4 ROWNUM=" & Chr(34) & NomZp & Chr(34) & ">" & TekZn & "</T1RXXXXG4>"
                    FileDodatok5.WriteLine(StrText)
                End If
            Next

            'Запись строки 001 G3, G4 ОБЩЕГО итога для БЕЗналоговых накладных
            If SumInsi = 0 Then 'Проверка на пустую строку 001
                ' R001 is written only when SumInsi is non-zero. Its PDV is also added to AllPDV,
                ' so R010G4 covers both the numbered rows and R001.
                StrText = "" & Chr(9) & Chr(9) & "<R001G3 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
                FileDodatok5.WriteLine(StrText)
                StrText = "" & Chr(9) & Chr(9) & "<R001G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
                FileDodatok5.WriteLine(StrText)
            Else
                TekZn = Format(SumInsi, "#0.00#")
                TekZn = Change_Point(TekZn)
                StrText = "" & Chr(9) & Chr(9) & "<R001G3>" & TekZn & "</R001G3>"
                FileDodatok5.WriteLine(StrText)
                TekZn = Format(SumInsiPDV, "#0.00#")
                TekZn = Change_Point(TekZn)
                AllPDV = AllPDV + Val(TekZn)
                StrText = "" & Chr(9) & Chr(9) & "<R001G4>" & TekZn & "</R001G4>"
                FileDodatok5.WriteLine(StrText)
            End If
            'Запись строки 010 G3, G4 ОБЩЕГО итога
            TekZn = Format(AllSum, "#0")
            ' The total was formatted with "#0", so it is rounded to a whole number, for example
            ' 1234.56 becomes "1235"; the comma swap only matters for formats with decimals.
            TekZn = Change_Point(TekZn)
            StrText = "" & Chr(9) & Chr(9) & "<R010G3>" & TekZn & "</R010G3>"
            FileDodatok5.WriteLine(StrText)
            TekZn = Format(AllPDV, "#0")
            TekZn = Change_Point(TekZn)
            StrText = "" & Chr(9) & Chr(9) & "<R010G4>" & TekZn & "</R010G4>"
            FileDodatok5.WriteLine(StrText)
        End If

        'Строка 011
        If ThisSchemaName = Schema Or ThisSchemaName = SchemaFOP Then
            ' R011 is written as nil only for the base and FOP schemas.
            StrText = "" & Chr(9) & Chr(9) & "<R011G3 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R011G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
        End If

        '2-ОЙ РАЗДЕЛ, 10.1.2 И 10.1.3 НАКОПИТЕЛЬНЫЕ СУММЫ ПДВ 
        'Сортировка массива
        indT3 = -1
        ' First pass over the second table: it builds the 030 groups from the SumNo and PDVNo
        ' columns into the separate Array3 arrays.
        For Rjd = 1 To RjdT2
            ' Rows whose type ends in "У", rows of type "ВМД" or "ВМДР", and rows with the code
            ' "300000000000" are zeroed in all four amounts. These zeros carry into the second
            ' pass, so such rows count in neither table.
            If Mid(Array2Tip(Rjd), Len(Array2Tip(Rjd)), 1) = "У" Then
                Array2Sum(Rjd) = 0
                Array2PDV(Rjd) = 0
                Array2SumNo(Rjd) = 0
                Array2PDVNo(Rjd) = 0
            End If
            If Array2Tip(Rjd) = "ВМД" Then
                Array2Sum(Rjd) = 0
                Array2PDV(Rjd) = 0
                Array2SumNo(Rjd) = 0
                Array2PDVNo(Rjd) = 0
            End If
            If Array2Tip(Rjd) = "ВМДР" Then
                Array2Sum(Rjd) = 0
                Array2PDV(Rjd) = 0
                Array2SumNo(Rjd) = 0
                Array2PDVNo(Rjd) = 0
            End If
            If Array2Kod(Rjd) = "300000000000" Then
                Array2Sum(Rjd) = 0
                Array2PDV(Rjd) = 0
                Array2SumNo(Rjd) = 0
                Array2PDVNo(Rjd) = 0
            End If
            ' Only rows with a non-zero PDVNo form 030 groups.
            If Array2PDVNo(Rjd) = 0 Then GoTo L3

            ' Grouping key: code after Val, month and year joined by " / ". A code of 0123 with
            ' month 3 gives "123 / 3 / " followed by the year.
            TekZn = Val(Array2Kod(Rjd)) & " / " & Array2Mon(Rjd) & " / " & Array2Yar(Rjd)
            ind = Array.LastIndexOf(Array3Znac, TekZn)
            If ind >= 0 Then
                Array3Suma(ind) += Array2SumNo(Rjd)
                Array3PDV(ind) += Array2PDVNo(Rjd)
            Else
                indT3 += 1
                Array3Znac(indT3) = TekZn
                ' Numeric sort key: code, then month in hundredths, then year offset in
                ' thousandths. Code 123, month 3 and a year equal to the report year give 123 +
                ' 0.03 + 0.005 = 123.035. The +5 keeps the offset positive for years back to five
                ' before the report year.
                Array3Copy(indT3) = Val(Array2Kod(Rjd)) + Val(Array2Mon(Rjd)) / 100 + (Array2Yar(Rjd) - Val(TextBoxYear.Text) + 5) / 1000
                If CheckBoxSort.Checked Then Array3Sort(indT3) = Array3Copy(indT3)
                ' Array3 is kept separate so that the Array2 rows stay intact for the second pass.
                Array3Kod(indT3) = Array2Kod(Rjd)
                Array3Mon(indT3) = Array2Mon(Rjd)
                Array3Yar(indT3) = Array2Yar(Rjd)
                Array3Suma(indT3) = Array2SumNo(Rjd)
                Array3PDV(indT3) = Array2PDVNo(Rjd)
            End If
L3:     Next

        'Сортировка массива
        ArraySortCislo = Nothing
        ' Fresh key array for the 020 groups; unused slots stay zero.
        ArraySortCislo = New Double(RazmerArrays) {}
        indT2 = -1
        ' Second pass. The "РК" and "РКР" rows are zeroed only here, so they still count in the
        ' 030 groups built above but not in 020.
        For Rjd = 1 To RjdT2
            If Array2Tip(Rjd) = "РК" Then
                Array2Sum(Rjd) = 0
                Array2PDV(Rjd) = 0
                Array2SumNo(Rjd) = 0
                Array2PDVNo(Rjd) = 0
            End If
            If Array2Tip(Rjd) = "РКР" Then
                Array2Sum(Rjd) = 0
                Array2PDV(Rjd) = 0
                Array2SumNo(Rjd) = 0
                Array2PDVNo(Rjd) = 0
            End If
            ' Only rows with a non-zero PDV form 020 groups.
            If Array2PDV(Rjd) = 0 Then GoTo L4
            TekZn = Val(Array2Kod(Rjd)) & " / " & Array2Mon(Rjd) & " / " & Array2Yar(Rjd)
            ind = Array.LastIndexOf(Array2Znac, TekZn)
            If ind >= 0 Then
                Array2Suma(ind) += Array2Sum(Rjd)
                Array2SumaPDV(ind) += Array2PDV(Rjd)
            Else
                indT2 += 1
                Array2Znac(indT2) = TekZn
                ArraySortCislo(indT2) = Val(Array2Kod(Rjd)) + Val(Array2Mon(Rjd)) / 100 + (Array2Yar(Rjd) - Val(TextBoxYear.Text) + 5) / 1000
                If CheckBoxSort.Checked Then Array2Sort(indT2) = ArraySortCislo(indT2)
                ' The in-place compaction follows the same rule as in the first table: indT2 stays
                ' below Rjd. The first pass has already read every row, so the overwrites are
                ' harmless.
                Array2Kod(indT2) = Array2Kod(Rjd)
                Array2Mon(indT2) = Array2Mon(Rjd)
                Array2Yar(indT2) = Array2Yar(Rjd)
                Array2Suma(indT2) = Array2Sum(Rjd)
                Array2SumaPDV(indT2) = Array2PDV(Rjd)
            End If
L4:     Next
        ' Sorts the 020 keys for Sort_Array.
        Array.Sort(ArraySortCislo)

        'Запись строки 020 10.1.2 После сортировки массива
        'Гр 2-ая
        If indT2 < 0 Then 'Проверка на случай если .xml строка 020 пустая
            ' With no groups, the R020 totals are written as nil and the table rows are omitted.
            StrText = "" & Chr(9) & Chr(9) & "<R020G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R020G5 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
        Else
            ' Unlike the first table, every group is written, numbered Rjd + 1. A code below 1
            ' becomes a nil cell in the same position.
            For Rjd = 0 To indT2
                IndSort = Sort_Array(Array2Sort, indT2, Rjd, "VAL")
                TekZn = Array2Kod(IndSort)
                StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG2 ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T2RXXXXG2>"
                If Val(TekZn) < 1 Then
                    StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG2 xsi:nil=" & Chr(34) & "true" & Chr(34) & " ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & "/>"
                End If
                FileDodatok5.WriteLine(StrText)
            Next

            'ГР 3А
            For Rjd = 0 To indT2
                IndSort = Sort_Array(Array2Sort, indT2, Rjd, "VAL")
                ' The month is padded, so 3 becomes "03". A month of zero, from a row without a
                ' G3D cell, is written as nil.
                TekZn = Format(Array2Mon(IndSort), "00")
                StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG3A ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T2RXXXXG3A>"
                If Val(TekZn) < 1 Then
                    StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG3A xsi:nil=" & Chr(34) & "true" & Chr(34) & " ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & "/>"
                End If
                FileDodatok5.WriteLine(StrText)
            Next

            'ГР 3Б
            For Rjd = 0 To indT2
                IndSort = Sort_Array(Array2Sort, indT2, Rjd, "VAL")
                ' The "00" format leaves a four-digit year unchanged; only a zero year becomes
                ' nil.
                TekZn = Format(Array2Yar(IndSort), "00")
                StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG3B ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T2RXXXXG3B>"
                If Val(TekZn) < 1 Then
                    StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG3B xsi:nil=" & Chr(34) & "true" & Chr(34) & " ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & "/>"
                End If
                FileDodatok5.WriteLine(StrText)
            Next

            'ГР 4
            AllSum = 0 : AllPDV = 0
            ' Totals are reset before this table. AllSum adds raw amounts, and AllPDV adds the
            ' rounded, printed values.
            For Rjd = 0 To indT2
                IndSort = Sort_Array(Array2Sort, indT2, Rjd, "VAL")
                AllSum = AllSum + Array2Suma(IndSort)
                TekZn = Format(Array2Suma(IndSort), "#0.00#")
                TekZn = Change_Point(TekZn)
                StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG4 ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T2RXXXXG4>"
                FileDodatok5.WriteLine(StrText)
            Next
            'ГР 5
            For Rjd = 0 To indT2
                IndSort = Sort_Array(Array2Sort, indT2, Rjd, "VAL")
                TekZn = Format(Array2SumaPDV(IndSort), "#0.00#")
                TekZn = Change_Point(TekZn)
                AllPDV = AllPDV + Val(TekZn)
                StrText = "" & Chr(9) & Chr(9) & "<T2RXXXXG5 ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T2RXXXXG5>"
                FileDodatok5.WriteLine(StrText)
            Next

            'Запись строки 020 10.1.2 ОБЩЕГО итога
            TekZn = Format(AllSum, "#0")
            TekZn = Change_Point(TekZn)
            StrText = "" & Chr(9) & Chr(9) & "<R020G4>" & TekZn & "</R020G4>"
            FileDodatok5.WriteLine(StrText)
            TekZn = Format(AllPDV, "#0")
            TekZn = Change_Point(TekZn)
            StrText = "" & Chr(9) & Chr(9) & "<R020G5>" & TekZn & "</R020G5>"
            FileDodatok5.WriteLine(StrText)
        End If

        'Запись строки 020 10.1.2 ОБЩЕГО итога Для БЕСПЛАТНОЙ раздачи, (пересчет будет в Додатке 9)
        If ThisSchemaName = Schema Or ThisSchemaName = SchemaFOP Then
            ' R021 is written as nil only for the base and FOP schemas.
            StrText = "" & Chr(9) & Chr(9) & "<R021G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R021G5 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
        End If

        'Сортировка массива
        ArraySortCislo = Nothing
        ' Array3Copy holds every 030 key whether or not sorting is checked. Its copy is sorted for
        ' Sort_Array, which looks at Array3Sort only when sorting is checked, and that is the only
        ' case in which Array3Sort was filled.
        ArraySortCislo = New Double(RazmerArrays) {}
        ' With no groups, the copy is all zero and the sorted array is not read, because the nil
        ' branch below is taken.
        Array3Copy.CopyTo(ArraySortCislo, 0)
        Array.Sort(ArraySortCislo)

        'Запись строки 030 10.1.3 После сортировки массива
        'Гр 2
        If indT3 < 0 Then 'Проверка на случай если .xml строка 10.1.3 пустая
            ' With no groups, the R030 totals are written as nil and the table rows are omitted.
            StrText = "" & Chr(9) & Chr(9) & "<R030G4 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
            StrText = "" & Chr(9) & Chr(9) & "<R030G5 xsi:nil=" & Chr(34) & "true" & Chr(34) & "/>"
            FileDodatok5.WriteLine(StrText)
        Else
            ' The 030 rows are written the same way as the 020 rows, from the Array3 groups.
            For Rjd = 0 To indT3
                IndSort = Sort_Array(Array3Sort, indT3, Rjd, "VAL")
                TekZn = Array3Kod(IndSort)
                StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG2 ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T3RXXXXG2>"
                If Val(TekZn) < 1 Then
                    StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG2 xsi:nil=" & Chr(34) & "true" & Chr(34) & " ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & "/>"
                End If
                FileDodatok5.WriteLine(StrText)
            Next
            'ГР 3А
            For Rjd = 0 To indT3
                IndSort = Sort_Array(Array3Sort, indT3, Rjd, "VAL")
                TekZn = Format(Array3Mon(IndSort), "00")
                StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG3A ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T3RXXXXG3A>"
                If Val(TekZn) < 1 Then
                    StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG3A xsi:nil=" & Chr(34) & "true" & Chr(34) & " ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & "/>"
                End If
                FileDodatok5.WriteLine(StrText)
            Next
            'ГР 3Б
            For Rjd = 0 To indT3
                IndSort = Sort_Array(Array3Sort, indT3, Rjd, "VAL")
                TekZn = Format(Array3Yar(IndSort), "00")
                StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG3B ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T3RXXXXG3B>"
                If Val(TekZn) < 1 Then
                    StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG3B xsi:nil=" & Chr(34) & "true" & Chr(34) & " ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & "/>"
                End If
                FileDodatok5.WriteLine(StrText)
            Next
            'ГР 4
            AllSum = 0 : AllPDV = 0
            For Rjd = 0 To indT3
                IndSort = Sort_Array(Array3Sort, indT3, Rjd, "VAL")
                AllSum = AllSum + Array3Suma(IndSort)
                TekZn = Format(Array3Suma(IndSort), "#0.00#")
                TekZn = Change_Point(TekZn)
                StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG4 ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T3RXXXXG4>"
                FileDodatok5.WriteLine(StrText)
            Next
            'ГР 5
            For Rjd = 0 To indT3
                IndSort = Sort_Array(Array3Sort, indT3, Rjd, "VAL")
                TekZn = Format(Array3PDV(IndSort), "#0.00#")
                TekZn = Change_Point(TekZn)
                AllPDV = AllPDV + Val(TekZn)
                StrText = "" & Chr(9) & Chr(9) & "<T3RXXXXG5 ROWNUM=" & Chr(34) & Rjd + 1 & Chr(34) & ">" & TekZn & "</T3RXXXXG5>"
                FileDodatok5.WriteLine(StrText)
            Next
            'Запись строки 030 10.1.3 ОБЩЕГО итога
            TekZn = Format(AllSum, "#0")
            TekZn = Change_Point(TekZn)
            StrText = "" & Chr(9) & Chr(9) & "<R030G4>" & TekZn & "</R030G4>"
            FileDodatok5.WriteLine(StrText)
            TekZn = Format(AllPDV, "#0")
            TekZn = Change_Point(TekZn)
            StrText = "" & Chr(9) & Chr(9) & "<R030G5>" & TekZn & "</R030G5>"
            FileDodatok5.WriteLine(StrText)
        End If

        '3-ИЙ РАЗДЕЛ ФАЙЛА, ЗАПИСЬ НИЖНЕЙ ЧАСТИ, РАЗДЕЛ ПОДПИСИ
        StrText = "" & Chr(9) & Chr(9) & "<HFILL>" & SokrToDay & "</HFILL>"
        ' The FOP output writes FIO_Buch before FIO_Boss; every other schema writes FIO_Boss
        ' first.
        FileDodatok5.WriteLine(StrText)
        If ThisSchemaName <> SchemaFOP Then
            StrText = FIO_Boss
            FileDodatok5.WriteLine(StrText)
        End If
        StrText = FIO_Buch
        FileDodatok5.WriteLine(StrText)
        If ThisSchemaName = SchemaFOP Then
            StrText = FIO_Boss
            FileDodatok5.WriteLine(StrText)
        End If
        StrText = ("" & Chr(9) & "</DECLARBODY>")
        FileDodatok5.WriteLine(StrText)
        StrText = ("</DECLAR>")
        FileDodatok5.WriteLine(StrText)
        ' The output ends here. Telo_Program opens a new writer for each following output.
        FileDodatok5.Close()
    End Sub

#End Region

#Region "Тело программы, которая считывает xml и выбирает нужные значения"
    ''' <summary>
    ''' Builds the source and output names, opens every source that exists and produces up to four
    ''' outputs. The first is the main one (base or FOP schema, with the other month registers
    ''' merged in when a quarter is built from monthly registers); the others are for the PererPred,
    ''' Spec and SH sources. Each source gets its own clear, header, parse and finish cycle.
    ''' </summary>
    Private Sub Telo_Program()
        Dim FileO1 As StreamReader, FileO2 As StreamReader, FileO3 As StreamReader, FileO4 As StreamReader, FileO5 As StreamReader, FileO6 As StreamReader
        On Error GoTo L4

        Dim IFO1 As String = "", IFO2 As String = "" 'Имена Файлов МЕСЯЦ1, МЕСЯЦ2
        Dim NewIFO As String, NewIFO4 As String
        Dim NewIFOPererPred As String, NewIFOSpec As String, NewIFOSH As String
        Dim IFO3 As String 'Имя Файла ПЕРЕРАСЧЕТ
        Dim IFO4 As String
        Dim IFO5 As String 'Имя Файла 10.1 СПЕЦ РЕЖ
        Dim IFO6 As String 'Имя Файла ФОД
        Dim IFO As String 'Имя ФайлаОснва
        Dim IFOstr As String
        Dim FlagIFO1 As Boolean = False, FlagIFO3 As Boolean = False, FlagIFO2 As Boolean = False, FlagIFO5 As Boolean = False
        Dim FlagIFO4 As Boolean = False, FlagMes2 As Boolean = False, FlagMes3 As Boolean = False
        Dim TextPomylky As String

        'Поиск считываем ли все месяцы, или из месяц-год можем сделать квартал определенного наляг.год
        Dim FlagIFO As Boolean = False
        ' Period resolution: month mode uses the box as the month. In quarter mode the box holds
        ' the quarter.
        IsFromMesMes = False
        IsFromMesKv = False
        IsFromKvKv = False


        If ListBoxMesKv.SelectedIndex = 0 Then
            Mont = TextBoxMonth.Text
            IsFromMesMes = True
        End If

        If ListBoxMesKv.SelectedIndex = 1 Then
            If CheckBoxFromMes.Checked = True Then 'Если КВАРТАЛ, то выбраны 3 месяца
                ' Quarter 2, for example, gives months 4, 5 and 6. Outside 1 to 4 the Mont values
                ' keep their previous contents.
                Select Case TextBoxMonth.Text
                    Case 1
                        Mont = 1
                        Mont2 = 2
                        Mont3 = 3
                    Case 2
                        Mont = 4
                        Mont2 = 5
                        Mont3 = 6
                    Case 3
                        Mont = 7
                        Mont2 = 8
                        Mont3 = 9
                    Case 4
                        Mont = 10
                        Mont2 = 11
                        Mont3 = 12
                End Select
                IsFromMesKv = True
            Else 'Если берутся подсчитанные раньше значения за квартал, то имеется только один месяц
                ' A quarterly source has a single period month, the last month of the quarter:
                ' quarter 3 gives 9.
                Select Case TextBoxMonth.Text
                    Case 1
                        Mont = 3
                    Case 2
                        Mont = 6
                    Case 3
                        Mont = 9
                    Case 4
                        Mont = 12
                End Select
                IsFromKvKv = True
            End If
        End If

        ' Clears state before any reading, since the parsers fill the arrays directly.
        ClearPeremens()

        LabelFile.Text = " "
        LabelFileSH.Text = " "
        LabelFilePererPred.Text = " "
        LabelFileSpec.Text = " "

        IFOstr = LabelDir.Text

        ' Name layout, 47 characters in all: DPI (4), OKPO (10), schema (6), "05100" (5), "00000"
        ' and the register number (7), period type (1), month (2), year (4), DPI again (4) and
        ' ".xml". DPI 512 and OKPO 1234567 give a name starting "05120001234567J12015".
        IFO = Format(Val(TextBoxDPI.Text), "0000")
        IFO = IFO & Format(Val(TextBoxOKPO.Text), "0000000000")
        IFO = IFO & Schema
        IFO = IFO & "05" & "1" & "00"
        IFO = IFO & "00000" & Format(Val(TextBoxNomer.Text), "00")
        If IsFromKvKv = True Then
            IFO = IFO & "2"
        Else
            IFO = IFO & "1"
        End If
        IFO = IFO & Format(Mont, "00") & Format(Val(TextBoxYear.Text), "0000") & Format(Val(TextBoxDPI.Text), "0000")
        IFO = IFO & ".xml"

        ' The base schema at characters 15 to 20 is swapped for another schema. Mid(IFO, 21, 27)
        ' takes everything from character 21, extension included.
        NewIFO4 = Mid(IFO, 1, 14) & SchemaSH & Mid(IFO, 21, 27)
        IFO3 = Mid(IFO, 1, 14) & SchemaPererPred & Mid(IFO, 21, 27)
        IFO5 = Mid(IFO, 1, 14) & SchemaSpec & Mid(IFO, 21, 27)
        IFO6 = Mid(IFO, 1, 14) & SchemaFOP & Mid(IFO, 21, 27)

        ' Period type and month, characters 33 to 35, for example "105" for month mode and month
        ' 5.
        IFO4 = Mid(IFO, 33, 3)
        If IsFromMesKv = True Then
            ' The month-file names keep characters 1 to 30 and add their own register number,
            ' period type 1 and their month, then year, DPI and extension from character 36. For
            ' quarter 2, the second name carries Nomer2 and "105".
            IFO1 = Mid(IFO, 1, 30) & Format(Val(TextBoxNomer2.Text), "00") & "1" & Format(Mont2, "00") & Mid(IFO, 36, 14)
            IFO2 = Mid(IFO, 1, 30) & Format(Val(TextBoxNomer3.Text), "00") & "1" & Format(Mont3, "00") & Mid(IFO, 36, 14)
            ' The quarter output is marked as period type 2 with its last month, for example
            ' "206".
            IFO4 = "2" & Format(Mont3, "00")
            IFO1 = IFOstr & "\" & IFO1
            IFO2 = IFOstr & "\" & IFO2
        End If

        ' Output names keep characters 1 to 14, put a fixed 16-character code in place of
        ' characters 15 to 30, then add the output number, the period part and characters 36 to
        ' 47, which gives 47 characters again.
        NewIFO = Mid(IFO, 1, 14) & "J021510310000000" & Format(Val(TextBoxNomerDod5.Text), "00") & IFO4 & Mid(IFO, 36, 12)
        NewIFOSH = Mid(IFO, 1, 14) & "J020920310000000" & Format(Val(TextBoxNomerDod5.Text), "00") & IFO4 & Mid(IFO, 36, 12)
        NewIFOPererPred = Mid(IFO, 1, 14) & "J028510410000000" & Format(Val(TextBoxNomerDod5.Text), "00") & IFO4 & Mid(IFO, 36, 12)
        NewIFOSpec = Mid(IFO, 1, 14) & "J029420310000000" & Format(Val(TextBoxNomerDod5.Text), "00") & IFO4 & Mid(IFO, 36, 12)

        ' The folder is prefixed only after the name arithmetic, because the Mid positions count
        ' from the start of the file name.
        IFO = IFOstr & "\" & IFO
        NewIFO4 = IFOstr & "\" & NewIFO4
        IFO3 = IFOstr & "\" & IFO3
        IFO5 = IFOstr & "\" & IFO5
        IFO6 = IFOstr & "\" & IFO6

        ' Sources are read, and outputs written, in code page 1251.
        If My.Computer.FileSystem.FileExists(IFO) Then FlagIFO1 = True : FileO1 = New StreamReader(IFO, Encoding.GetEncoding(1251))
        ' This is checked after IFO, so when both files exist the F register is the one read and
        ' the first reader is closed. The output name gets "F" at character 15, which must happen
        ' before the folder is prefixed below.
        If My.Computer.FileSystem.FileExists(IFO6) Then FlagIFO4 = True : NewIFO = Mid(NewIFO, 1, 14) & "F" & Mid(NewIFO, 16, Len(NewIFO) - 15) : FileO1?.Close() : FileO1 = New StreamReader(IFO6, Encoding.GetEncoding(1251))
        ' PererPred, Spec and SH sources are opened independently, and each gets its own output
        ' further down.
        If My.Computer.FileSystem.FileExists(IFO3) Then FlagIFO2 = True : FileO2 = New StreamReader(IFO3, Encoding.GetEncoding(1251))
        If My.Computer.FileSystem.FileExists(IFO5) Then FlagIFO5 = True : FileO5 = New StreamReader(IFO5, Encoding.GetEncoding(1251))
        If My.Computer.FileSystem.FileExists(NewIFO4) Then FlagIFO3 = True : FileO6 = New StreamReader(NewIFO4, Encoding.GetEncoding(1251))

        ' The output paths are prefixed only now, after the FOP rename above has changed character
        ' 15 of the bare name.
        NewIFO = IFOstr & "\" & NewIFO
        NewIFOSH = IFOstr & "\" & NewIFOSH
        NewIFOPererPred = IFOstr & "\" & NewIFOPererPred
        NewIFOSpec = IFOstr & "\" & NewIFOSpec

        If IsFromMesKv = True Then
            ' Month files are looked for only in the three-month quarter mode.
            If My.Computer.FileSystem.FileExists(IFO1) Then FlagMes2 = True : FileO3 = New StreamReader(IFO1, Encoding.GetEncoding(1251))
            If My.Computer.FileSystem.FileExists(IFO2) Then FlagMes3 = True : FileO4 = New StreamReader(IFO2, Encoding.GetEncoding(1251))
        End If
        ' Set before any ZanosInReestr call, which writes it into HFILL.
        SokrToDay = (Format(Today.Day, "00") & Format(Today.Month, "00") & Format(Today.Year, "0000"))

        ' The base schema is the default; the FOP schema replaces it only when the F register
        ' exists.
        ThisSchemaName = Schema
        If FlagIFO4 Then ThisSchemaName = SchemaFOP 'Если есть ФОД данные, то переименовавываем темплейт в темплейт ФОД

        If FlagIFO1 Or FlagIFO4 Then
            ' Opened with append False, so an existing output is overwritten.
            FileDodatok5 = New StreamWriter(NewIFO, False, Encoding.GetEncoding(1251))
            IsBody = False
            Do While FileO1.Peek() <> -1
                StrText = FileO1.ReadLine()
                s = StrText
                ' Lines with HDDGVUM or HNDGVUM are neither copied nor parsed.
                If InStr(1, StrText, "<HDDGVUM", vbTextCompare) > 0 Then GoTo L3
                If InStr(1, StrText, "<HNDGVUM>", vbTextCompare) > 0 Then GoTo L3
                Obrabotka_ShapkaReestr()
                Obrabotka_FailReestr()
L3:         Loop
            ' FlagIFO records that the main output is open and its header written, so the month
            ' files below only add rows.
            FlagIFO = True
            FileO1.Close()
        End If

        ' Month-file rows continue after the main register's highest slot.
        RjdA1 = RjdT1 : RjdA2 = RjdT2 'Добавка к Ряду в программе, которая в общем массиве сработает, если есть корректировки, для увеличения номера строки для последующей раскладки.

        If IsFromMesKv = True Then
            If FlagMes2 Then
                IsBody = False
                ' If the main register is missing, the second month's file opens the output and
                ' provides the header. The GoTo enters the loop at its Peek test, so an empty file
                ' reads nothing.
                If FlagIFO = False Then FileDodatok5 = New StreamWriter(NewIFO, False, Encoding.GetEncoding(1251))
                GoTo L2
            Else
                GoTo L5
            End If
' Label-based loop over the second month's file. The header is handled only while no earlier file
' has supplied it.
L1:         StrText = FileO3.ReadLine()
            s = StrText
            If FlagIFO = False Then
                If InStr(1, StrText, "<HDDGVUM", vbTextCompare) > 0 Then GoTo L2
                If InStr(1, StrText, "<HNDGVUM>", vbTextCompare) > 0 Then GoTo L2
                Obrabotka_ShapkaReestr()
            End If
            Obrabotka_FailReestr()
' Keeps reading while the file has more characters.
L2:         If FileO3.Peek() <> -1 Then GoTo L1
            FileO3.Close()
            FlagIFO = True
' Third-month rows continue after everything read so far. This point is also reached when the
' second month's file is missing.
L5:         RjdA1 = RjdT1 : RjdA2 = RjdT2
            If FlagMes3 Then
                IsBody = False
                If FlagIFO = False Then FileDodatok5 = New StreamWriter(NewIFO, False, Encoding.GetEncoding(1251))
                Do While FileO4.Peek() <> -1
                    StrText = FileO4.ReadLine()
                    s = StrText
                    If FlagIFO = False Then
                        If InStr(1, StrText, "<HDDGVUM", vbTextCompare) > 0 Then GoTo L6
                        If InStr(1, StrText, "<HNDGVUM>", vbTextCompare) > 0 Then GoTo L6
                        Obrabotka_ShapkaReestr()
                    End If
                    Obrabotka_FailReestr()
L6:             Loop
                FileO4.Close()
                FlagIFO = True
            End If

        End If

        ' With no source at all, the message lists the five main-file paths tried. The month-file
        ' names are not listed.
        If FlagIFO = False And FlagIFO2 = False And FlagIFO5 = False And FlagIFO3 = False Then
            TextPomylky = "Жоден файл не знайдено: " & Chr(13) & Chr(10)
            TextPomylky = TextPomylky & IFO & Chr(13) & Chr(10)
            TextPomylky = TextPomylky & IFO6 & Chr(13) & Chr(10)
            TextPomylky = TextPomylky & IFO3 & Chr(13) & Chr(10)
            TextPomylky = TextPomylky & IFO5 & Chr(13) & Chr(10)
            TextPomylky = TextPomylky & NewIFO4 & Chr(13) & Chr(10)
            MsgBox(TextPomylky, , "Помилка")
            GoTo L1b
        End If

        If FlagIFO = True Then
            ' Finishes the main output only if it was opened.
            ZanosInReestr()
            LabelFile.Text = NewIFO
        End If

        If FlagIFO2 Then
            ' Each extra source starts from cleared state, so arrays, offsets and signature lines
            ' from the previous output do not carry over. These sources have every line passed to
            ' both Obrabotka methods, with no HDDGVUM or HNDGVUM skip.
            ClearPeremens()
            ThisSchemaName = SchemaPererPred
            IsBody = False
            ' Each extra output gets its own writer, which ZanosInReestr closes.
            FileDodatok5 = New StreamWriter(NewIFOPererPred, False, Encoding.GetEncoding(1251))
            Do While FileO2.Peek() <> -1
                StrText = FileO2.ReadLine()
                s = StrText
                Obrabotka_ShapkaReestr()
                Obrabotka_FailReestr()
            Loop
            FlagIFO = True
            FileO2.Close()
            RjdA1 = RjdT1 : RjdA2 = RjdT2 'Добавка к Ряду в программе, которая в общем массиве сработает, если есть корректировки, для увеличения номера строки для последующей раскладки.
            ZanosInReestr()
            LabelFilePererPred.Text = NewIFOPererPred
        End If

        If FlagIFO5 Then
            ClearPeremens()
            ThisSchemaName = SchemaSpec
            IsBody = False
            FileDodatok5 = New StreamWriter(NewIFOSpec, False, Encoding.GetEncoding(1251))
            Do While FileO5.Peek() <> -1
                StrText = FileO5.ReadLine()
                s = StrText
                Obrabotka_ShapkaReestr()
                Obrabotka_FailReestr()
            Loop
            FlagIFO = True
            FileO5.Close()
            RjdA1 = RjdT1 : RjdA2 = RjdT2 'Добавка к Ряду в программе, которая в общем массиве сработает, если есть корректировки, для увеличения номера строки для последующей раскладки.
            ZanosInReestr()
            LabelFileSpec.Text = NewIFOSpec
        End If

        If FlagIFO3 Then
            ' The SH source follows the same cycle, with the SH schema controlling the extra HSG
            ' and HPV header tags.
            ClearPeremens()
            ThisSchemaName = SchemaSH
            IsBody = False
            FileDodatok5 = New StreamWriter(NewIFOSH, False, Encoding.GetEncoding(1251))
            Do While FileO6.Peek() <> -1
                StrText = FileO6.ReadLine()
                s = StrText
                Obrabotka_ShapkaReestr()
                Obrabotka_FailReestr()
            Loop
            FileO6.Close()
            RjdA1 = RjdT1 : RjdA2 = RjdT2 'Добавка к Ряду в программе, которая в общем массиве сработает, если есть корректировки, для увеличения номера строки для последующей раскладки.
            ZanosInReestr()
            LabelFileSH.Text = NewIFOSH
        End If
L1b:
        Exit Sub
L4:
        ' The readers and the output are closed, so no file stays locked.
        FileDodatok5?.Close()
        For Each Reader As StreamReader In {FileO1, FileO2, FileO3, FileO4, FileO5, FileO6}
            Reader?.Close()
        Next
        ' After the message, Resume L1b leaves through Exit Sub.
        MsgBox(Err.Description)
        Resume L1b
    End Sub
#End Region

End Class
