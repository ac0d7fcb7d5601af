Imports System.Configuration
Imports System.Reflection
Imports Dodatok5

' Drives the real Form1 as a user would: registers written into a temporary folder, the boxes
' filled in, "Виконати" clicked, the appendix file read back. All tests stay in this one class, so
' xunit runs them one after another.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random folder under the temp path, because xunit builds a new
    ''' instance of the class for every test; registers and the appendices the program writes both
    ''' land here.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Registers are written and appendices read back in the encoding their XML header declares, so
    ''' the Cyrillic text compares equal to the literals in the asserts.
    ''' </summary>
    Private ReadOnly Win1251 As Encoding = Encoding.GetEncoding(1251)
    ''' <summary>
    ''' A new Form1 for each test, but My.Settings outlive it, which is why a test that relies on
    ''' saved inputs sets them itself.
    ''' </summary>
    Private ReadOnly Window As New Form1()

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>
    ''' The form is disposed before the folder is deleted, recursively, so the appendix files the
    ''' program wrote there go too.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Dispose()
        Directory.Delete(Dir, True)
    End Sub

    Private Function Find(name As String, Optional owner As Form = Nothing) As Control
        ' Searches nested containers as well and takes the first match; a name with no control
        ' throws instead of returning Nothing, so a mistyped control name fails the test at once.
        ' Passing owner reaches a second form, as the settings test does.
        Return If(owner, Window).Controls.Find(name, True)(0)
    End Function

    ' Shows the form (its Load restores My.Settings), then fills in the payer data and the folder.
    Private Sub Open(month As String)
        ' Shown first so Load has already run; filling the boxes before Load would let the
        ' restored settings overwrite them.
        Window.Show()
        Find("LabelDir").Text = Dir
        Find("TextBoxOKPO").Text = "12345678"
        Find("TextBoxDPI").Text = "2650"
        Find("TextBoxYear").Text = "2024"
        ' The month comes in as text so a test can put an out-of-range value such as "13" in the
        ' box.
        Find("TextBoxMonth").Text = month
        Find("TextBoxNomer").Text = "01"
        Find("TextBoxNomerDod5").Text = "01"
        ' Index 0 is month mode; the quarter-switch test shows that selecting it hides the
        ' quarter-only boxes.
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 0
        ' Sorting off keeps rows in register order unless a test turns it on.
        CType(Find("CheckBoxSort"), CheckBox).Checked = False
    End Sub

    ' Clicks "Виконати" (or does the given action) and returns the text of any message box it
    ' showed, closing the box.
    Private Function Run(Optional action As Action = Nothing) As String
        ' Text from every box closed during the action is appended here, so two boxes give their
        ' texts run together and "" means none was shown.
        Dim shown As String = ""
        ' A WinForms timer ticks on the UI thread, and a modal box pumps messages, so the ticks
        ' keep coming while the click below is blocked inside the box.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' The ToList snapshot is needed because closing a form changes OpenForms while it
                ' is being walked; the main window is skipped so only dialogs are handled.
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot Window).ToList()
                    ' Mono's message box keeps its text in this field; the folder dialog has none and is closed with its OK button.
                    Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text Is Nothing Then
                        ' Presses the dialog's default button, accepting the folder it opened
                        ' with.
                        box.AcceptButton.PerformClick()
                    Else
                        shown &= text.GetValue(box)
                        box.Close()
                    End If
                Next
            End Sub
        ' Started before the click so it is already running when a modal box blocks the call
        ' below.
        timer.Start()
        ' The action runs synchronously and returns only after each box it raised has been closed
        ' by a tick.
        If action Is Nothing Then CType(Find("ButtonDo"), Button).PerformClick() Else action()
        ' Stopping the timer here keeps it from closing windows in later steps of the test.
        timer.Dispose()
        Return shown
    End Function

    ' Moves the focus into the named box, then out of it.
    Private Sub LeaveBox(name As String)
        ' Moving the focus away afterwards raises the named box's leave checks; passing
        ' TextBoxNomerDod5 itself would not leave anything.
        Find(name).Focus()
        Find("TextBoxNomerDod5").Focus()
    End Sub

    ' Writes a register named as the program looks it up: DPI + code + schema + "05100" + "00000" +
    ' register № + period type + month + year + DPI.
    Private Sub Register(schema As String, nomer As String, type As String, month As String, rows As String)
        ' Only F12015 registers get the head as HFO; the F test checks that the appendix then puts
        ' HBUH before it.
        Dim boss = If(schema = "F12015", "<HFO>Іваненко</HFO>", "<HBOS>Іваненко</HBOS>")
        ' For J12015, № 01, type 1, month 03 this gives
        ' "26500012345678J1201505100000000110320242650.xml", the name the quarter test deletes
        ' with month 07 and 08. HDDGVUM/HNDGVUM and HFILL are filled in, but the month test
        ' expects nil contract cells and today's HFILL in the appendix.
        File.WriteAllText(Path.Combine(Dir, "26500012345678" & schema & "0510000000" & nomer & type & month & "20242650.xml"),
$"<?xml version=""1.0"" encoding=""windows-1251""?>
<DECLAR xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:noNamespaceSchemaLocation=""{schema}05.xsd"">
<DECLARHEAD>
<C_DOC>{Left(schema, 3)}</C_DOC>
<C_DOC_SUB>{Right(schema, 3)}</C_DOC_SUB>
<C_DOC_VER>5</C_DOC_VER>
<C_DOC_CNT>1</C_DOC_CNT>
<PERIOD_MONTH>{Val(month)}</PERIOD_MONTH>
<PERIOD_TYPE>{type}</PERIOD_TYPE>
</DECLARHEAD>
<DECLARBODY>
<HNAME>ТОВ Тест</HNAME>
<HTIN>99999999</HTIN>
<HNPDV>123456789012</HNPDV>
<HDDGVUM>01012024</HDDGVUM>
<HNDGVUM>5</HNDGVUM>
{rows}{boss}
<HBUH>Петренко</HBUH>
<HFILL>01012024</HFILL>
</DECLARBODY>
</DECLAR>
", Win1251)
    End Sub

    ' One cell of a table row; Nothing gives a nil cell.
    Private Shared Function Cell(tag As String, row As Integer, value As String) As String
        ' Cell("T1RXXXXG6", 4, Nothing) gives <T1RXXXXG6 xsi:nil="true" ROWNUM="4"/>; vbLf puts
        ' every cell on its own line, as Column expects after reading back.
        Return If(value Is Nothing, $"<{tag} xsi:nil=""true"" ROWNUM=""{row}""/>", $"<{tag} ROWNUM=""{row}"">{value}</{tag}>") & vbLf
    End Function

    ' One row of table 1 (issued invoices): type G4, buyer code G6, sum G8, tax G9.
    Private Shared Function T1(row As Integer, type As String, code As String, sum As String, tax As String) As String
        Return Cell("T1RXXXXG4", row, type) & Cell("T1RXXXXG6", row, code) & Cell("T1RXXXXG8", row, sum) & Cell("T1RXXXXG9", row, tax)
    End Function

    ' One row of table 2 (received invoices): date G3D, type G5, seller code G7, G9/G10, G13/G14.
    Private Shared Function T2(row As Integer, day As String, type As String, code As String, sum As String, tax As String, Optional sumNo As String = Nothing, Optional taxNo As String = Nothing) As String
        ' The last two cells default to nil; only a row with G13/G14 values shows up in table 3 of
        ' the appendix.
        Return Cell("T2RXXXXG3D", row, day) & Cell("T2RXXXXG5", row, type) & Cell("T2RXXXXG7", row, code) & Cell("T2RXXXXG9", row, sum) &
            Cell("T2RXXXXG10", row, tax) & Cell("T2RXXXXG13", row, sumNo) & Cell("T2RXXXXG14", row, taxNo)
    End Function

    ' The appendix file's lines, without their indentation.
    Private Function Appendix(name As String) As String()
        ' The name is the middle part only; "J02151031000000001103" reads the file whose full path
        ' the month test expects in LabelFile. Trimming lets whole lines be compared without
        ' caring about indentation.
        Return File.ReadAllLines(Path.Combine(Dir, "26500012345678" & name & "20242650.xml"), Win1251).Select(Function(l) l.Trim()).ToArray()
    End Function

    ' The lines of one table column, e.g. Column(lines, "T1RXXXXG2") → {"200", "100"}.
    Private Shared Function Column(lines As String(), tag As String) As String()
        ' The space after the tag keeps T2RXXXXG3 from matching T2RXXXXG3A lines. Text is cut
        ' between the first ">" and the next "<", so a nil cell yields "".
        Return lines.Where(Function(l) l.StartsWith("<" & tag & " ")).Select(Function(l) l.Substring(l.IndexOf(">") + 1).Split("<"c)(0)).ToArray()
    End Function

    <Fact>
    Public Sub FormLoadsItsInputsFromMySettings()
        ' The generated settings class is reached by name through reflection; CByte and the Double
        ' literal give each value the type the test stores the setting with.
        Dim settings = CType(GetType(Form1).Assembly.GetType("Dodatok5.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings("Nomer") = CByte(1)
        settings("NomerDod5") = CByte(7)
        ' Shown back as "00123456": the code is padded to eight digits, and Nomer 1 and NomerDod5
        ' 7 come back as two digits, "01" and "07".
        settings("KodOKPO") = 123456.0
        settings("IndexListBoxMesKv") = CByte(1)
        settings("SortTIN") = True
        Window.Show()
        Assert.Equal("Створення додатку 5 з реєстру податкових накладних (1.29.21)", Window.Text)
        Assert.Equal("01", Find("TextBoxNomer").Text)
        Assert.Equal("07", Find("TextBoxNomerDod5").Text)
        Assert.Equal("00123456", Find("TextBoxOKPO").Text)
        Assert.Equal("квартал:", Find("LabelMesKv").Text)
        Assert.True(CType(Find("CheckBoxSort"), CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub MonthRegisterGivesAppendixFile()
        ' Buyer 200 appears twice and is merged: 100.4 + 10 gives 110.40 and 20.1 + 2 gives 22.10,
        ' and it stays first. Row 4 has no code, so its 40/8 goes to R001G3/R001G4. R010 is the
        ' whole-number total of all four rows, 200.4 written as 200. Only T2 row 2 has G13/G14
        ' (30/6), so it alone is in table 3.
        Register("J12015", "01", "1", "03",
            T1(1, "ПНП", "200", "100.4", "20.1") & T1(2, "ПНП", "100", "50", "10") &
            T1(3, "ПНП", "200", "10", "2") & T1(4, "ПНП", Nothing, "40", "8") &
            T2(1, "15022024", "ПНП", "555", "200", "40") & T2(2, "10032024", "ПНП", "555", "100", "20", "30", "6"))
        Open("3")
        ' An empty result means no message box at all; every error path shows one.
        Assert.Equal("", Run())
        Dim today = Format(Now, "ddMMyyyy")
        Assert.Equal({
            "<?xml version=""1.0"" encoding=""windows-1251""?>",
            "<DECLAR xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:noNamespaceSchemaLocation=""J0215102.xsd"">",
            "<DECLARHEAD>", "<C_DOC>J02</C_DOC>", "<C_DOC_SUB>151</C_DOC_SUB>", "<C_DOC_VER>3</C_DOC_VER>",
            "<C_DOC_CNT>1</C_DOC_CNT>", "<PERIOD_MONTH>3</PERIOD_MONTH>", "<PERIOD_TYPE>1</PERIOD_TYPE>", "</DECLARHEAD>",
            "<DECLARBODY>", "<HZ>1</HZ>", "<HZY>2024</HZY>", "<HZM>3</HZM>", "<HZYP xsi:nil=""true""/>",
            "<HNAME>ТОВ Тест</HNAME>", "<HTIN>12345678</HTIN>",
            "<HDDGVSD xsi:nil=""true""/>", "<HNDGVSD xsi:nil=""true""/>", "<HDDGVUM xsi:nil=""true""/>", "<HNDGVUM xsi:nil=""true""/>",
            "<HNPDV>123456789012</HNPDV>",
            "<T1RXXXXG2 ROWNUM=""1"">200</T1RXXXXG2>", "<T1RXXXXG2 ROWNUM=""2"">100</T1RXXXXG2>",
            "<T1RXXXXG3 ROWNUM=""1"">110.40</T1RXXXXG3>", "<T1RXXXXG3 ROWNUM=""2"">50.00</T1RXXXXG3>",
            "<T1RXXXXG4 ROWNUM=""1"">22.10</T1RXXXXG4>", "<T1RXXXXG4 ROWNUM=""2"">10.00</T1RXXXXG4>",
            "<R001G3>40.00</R001G3>", "<R001G4>8.00</R001G4>", "<R010G3>200</R010G3>", "<R010G4>40</R010G4>",
            "<R011G3 xsi:nil=""true""/>", "<R011G4 xsi:nil=""true""/>",
            "<T2RXXXXG2 ROWNUM=""1"">555</T2RXXXXG2>", "<T2RXXXXG2 ROWNUM=""2"">555</T2RXXXXG2>",
            "<T2RXXXXG3A ROWNUM=""1"">02</T2RXXXXG3A>", "<T2RXXXXG3A ROWNUM=""2"">03</T2RXXXXG3A>",
            "<T2RXXXXG3B ROWNUM=""1"">2024</T2RXXXXG3B>", "<T2RXXXXG3B ROWNUM=""2"">2024</T2RXXXXG3B>",
            "<T2RXXXXG4 ROWNUM=""1"">200.00</T2RXXXXG4>", "<T2RXXXXG4 ROWNUM=""2"">100.00</T2RXXXXG4>",
            "<T2RXXXXG5 ROWNUM=""1"">40.00</T2RXXXXG5>", "<T2RXXXXG5 ROWNUM=""2"">20.00</T2RXXXXG5>",
            "<R020G4>300</R020G4>", "<R020G5>60</R020G5>", "<R021G4 xsi:nil=""true""/>", "<R021G5 xsi:nil=""true""/>",
            "<T3RXXXXG2 ROWNUM=""1"">555</T3RXXXXG2>", "<T3RXXXXG3A ROWNUM=""1"">03</T3RXXXXG3A>", "<T3RXXXXG3B ROWNUM=""1"">2024</T3RXXXXG3B>",
            "<T3RXXXXG4 ROWNUM=""1"">30.00</T3RXXXXG4>", "<T3RXXXXG5 ROWNUM=""1"">6.00</T3RXXXXG5>", "<R030G4>30</R030G4>", "<R030G5>6</R030G5>",
            "<HFILL>" & today & "</HFILL>", "<HBOS>Іваненко</HBOS>", "<HBUH>Петренко</HBUH>", "</DECLARBODY>", "</DECLAR>"},
            Appendix("J02151031000000001103"))
        ' The label shows the path with backslashes; Replace turns them into the separator
        ' Path.Combine uses here.
        Assert.Equal(Path.Combine(Dir, "26500012345678J0215103100000000110320242650.xml"), Find("LabelFile").Text.Replace("\", "/"))
    End Sub

    <Fact>
    Public Sub FRegisterGivesFAppendixWithAccountantFirst()
        Register("F12015", "01", "1", "03", T1(1, "ПНП", "100", "50", "10"))
        Open("3")
        Assert.Equal("", Run())
        Dim lines = Appendix("F02151031000000001103")
        Assert.Contains("<DECLAR xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:noNamespaceSchemaLocation=""F0215102.xsd"">", lines)
        Assert.Contains("<C_DOC>F02</C_DOC>", lines)
        ' The last four lines minus the final </DECLAR>: in the F appendix HBUH comes before HFO,
        ' whereas the J appendix has HBOS before HBUH.
        Assert.Equal({"<HBUH>Петренко</HBUH>", "<HFO>Іваненко</HFO>", "</DECLARBODY>"}, lines.Skip(lines.Length - 4).Take(3))
    End Sub

    <Fact>
    Public Sub QuarterMergesThreeMonthlyRegisters()
        ' Buyer 100 appears in July and September, so the merged row sums 10 + 40 into 50.00; rows
        ' keep their first-seen order 100, 200, 300.
        Register("J12015", "01", "1", "07", T1(1, "ПНП", "100", "10", "2") & T1(2, "ПНП", "200", "20", "4"))
        Register("J12015", "02", "1", "08", T1(1, "ПНП", "300", "30", "6"))
        Register("J12015", "03", "1", "09", T1(1, "ПНП", "100", "40", "8"))
        ' With quarter mode chosen below, "3" is taken as the third quarter: the appendix ends in
        ' 1209 and carries PERIOD_MONTH 9 and HZKV 3.
        Open("3")
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 1
        CType(Find("CheckBoxFromMes"), CheckBox).Checked = True
        ' Register numbers 02 and 03 match the August and September files; the July one uses
        ' TextBoxNomer's 01.
        Find("TextBoxNomer2").Text = "02"
        Find("TextBoxNomer3").Text = "03"
        Assert.Equal("", Run())
        Dim lines = Appendix("J02151031000000001209")
        Assert.Contains("<PERIOD_MONTH>9</PERIOD_MONTH>", lines)
        Assert.Contains("<PERIOD_TYPE>2</PERIOD_TYPE>", lines)
        Assert.Contains("<HZKV>3</HZKV>", lines)
        Assert.Equal({"100", "200", "300"}, Column(lines, "T1RXXXXG2"))
        Assert.Equal({"50.00", "20.00", "30.00"}, Column(lines, "T1RXXXXG3"))
        ' Only the third month's register: it alone gives the appendix, totals included.
        File.Delete(Path.Combine(Dir, "26500012345678J1201505100000000110720242650.xml"))
        File.Delete(Path.Combine(Dir, "26500012345678J1201505100000000210820242650.xml"))
        ' Two of the three registers are now missing, yet the run shows no message and rewrites
        ' the same appendix file.
        Assert.Equal("", Run())
        lines = Appendix("J02151031000000001209")
        Assert.Equal({"100"}, Column(lines, "T1RXXXXG2"))
        Assert.Contains("</DECLAR>", lines)
    End Sub

    <Fact>
    Public Sub QuarterReadsQuarterlyRegister()
        ' A type-2 register for month 03 is read as quarter 1 without CheckBoxFromMes, and the
        ' appendix keeps that period, ending in 1203.
        Register("J12015", "01", "2", "03", T1(1, "ПНП", "100", "10", "2"))
        Open("1")
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 1
        Assert.Equal("", Run())
        Dim lines = Appendix("J02151031000000001203")
        Assert.Contains("<HZKV>1</HZKV>", lines)
        Assert.Equal({"100"}, Column(lines, "T1RXXXXG2"))
    End Sub

    <Fact>
    Public Sub OtherRegistersGiveTheirOwnAppendices()
        ' No J12015 register here, so the main appendix label stays blank while each of the three
        ' other schemas yields its own appendix and label.
        Register("J12008", "01", "1", "03", T1(1, "ПНП", "851", "10", "2"))
        Register("J12094", "01", "1", "03", T1(1, "ПНП", "942", "10", "2"))
        Register("J12090", "01", "1", "03", T1(1, "ПНП", "92", "10", "2"))
        Open("3")
        Assert.Equal("", Run())
        Dim perer = Appendix("J02851041000000001103")
        Assert.Contains("<C_DOC_SUB>851</C_DOC_SUB>", perer)
        Assert.Contains("<C_DOC_VER>4</C_DOC_VER>", perer)
        Assert.Equal({"851"}, Column(perer, "T1RXXXXG2"))
        Dim spec = Appendix("J02942031000000001103")
        Assert.Contains("<C_DOC_SUB>942</C_DOC_SUB>", spec)
        Assert.Contains("<HPV>100</HPV>", spec)
        Assert.DoesNotContain("<HSG>1</HSG>", spec)
        Assert.Equal({"942"}, Column(spec, "T1RXXXXG2"))
        Dim sh = Appendix("J02092031000000001103")
        Assert.Contains("<C_DOC_SUB>092</C_DOC_SUB>", sh)
        ' In the J02092 appendix HSG 1 sits between HZ and HPV; the J02942 one has HPV but no HSG.
        Assert.Equal({"<HZ>1</HZ>", "<HSG>1</HSG>", "<HPV>100</HPV>"}, sh.SkipWhile(Function(l) l <> "<HZ>1</HZ>").Take(3))
        Assert.Equal({"92"}, Column(sh, "T1RXXXXG2"))
        Assert.Equal("", Find("LabelFile").Text.Trim())
        Assert.EndsWith("J0285104100000000110320242650.xml", Find("LabelFilePererPred").Text)
        Assert.EndsWith("J0294203100000000110320242650.xml", Find("LabelFileSpec").Text)
        Assert.EndsWith("J0209203100000000110320242650.xml", Find("LabelFileSH").Text)
        File.Delete(Path.Combine(Dir, "26500012345678J1200805100000000110320242650.xml"))
        ' With its register gone, the next run clears LabelFilePererPred; labels are checked after
        ' Trim because a blank label need not be empty.
        Assert.Equal("", Run())
        Assert.Equal("", Find("LabelFilePererPred").Text.Trim())
    End Sub

    <Fact>
    Public Sub SortByTinOrdersRowsByCodeThenMonth()
        ' Sorting orders table 1 by buyer code (300, 100, 200 become 100, 200, 300, each sum kept
        ' with its code). Tables 2 and 3 go by code and then month: seller 444 first, then the two
        ' 555 rows, February before March.
        Register("J12015", "01", "1", "03",
            T1(1, "ПНП", "300", "10", "2") & T1(2, "ПНП", "100", "20", "4") & T1(3, "ПНП", "200", "30", "6") &
            T2(1, "10032024", "ПНП", "555", "10", "2", "10", "2") & T2(2, "10022024", "ПНП", "555", "20", "4", "20", "4") &
            T2(3, "10032024", "ПНП", "444", "30", "6", "30", "6"))
        Open("3")
        CType(Find("CheckBoxSort"), CheckBox).Checked = True
        Assert.Equal("", Run())
        Dim lines = Appendix("J02151031000000001103")
        Assert.Equal({"100", "200", "300"}, Column(lines, "T1RXXXXG2"))
        Assert.Equal({"20.00", "30.00", "10.00"}, Column(lines, "T1RXXXXG3"))
        Assert.Equal({"444", "555", "555"}, Column(lines, "T2RXXXXG2"))
        Assert.Equal({"03", "02", "03"}, Column(lines, "T2RXXXXG3A"))
        Assert.Equal({"30.00", "20.00", "10.00"}, Column(lines, "T2RXXXXG4"))
        Assert.Equal({"444", "555", "555"}, Column(lines, "T3RXXXXG2"))
        Assert.Equal({"03", "02", "03"}, Column(lines, "T3RXXXXG3A"))
    End Sub

    <Fact>
    Public Sub QuarterSwitchTurnsMonthIntoQuarterAndLabelsItsMonths()
        ' The quarter-mode switch turns month 7 into quarter 3 and names July to September in the
        ' labels.
        Open("7")
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 1
        Assert.Equal("3", Find("TextBoxMonth").Text)
        Assert.Equal("квартал:", Find("LabelMesKv").Text)
        Assert.True(Find("CheckBoxFromMes").Visible)
        Assert.False(Find("TextBoxNomer2").Visible)
        CType(Find("CheckBoxFromMes"), CheckBox).Checked = True
        Assert.Equal("№ реєстра (звітний) у липні:", Find("LabelMon1").Text)
        Assert.Equal("серпні", Find("LabelMon2").Text)
        Assert.Equal("вересні", Find("LabelMon3").Text)
        Assert.True(Find("TextBoxNomer2").Visible)
        Assert.True(Find("TextBoxNomer3").Visible)
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 0
        Assert.Equal("місяць:", Find("LabelMesKv").Text)
        Assert.False(Find("CheckBoxFromMes").Visible)
        Assert.False(Find("TextBoxNomer2").Visible)
    End Sub

    <Fact>
    Public Sub NoRegisterFoundWritesNothingAndListsTheNames()
        ' With no register in the folder, the message lists the five names looked up, one per
        ' schema, each built from the code, DPI, №, period type, month and year, and no file is
        ' written.
        Open("3")
        Dim message = Run()
        Assert.StartsWith("Жоден файл не знайдено:", message)
        For Each schema In {"J12015", "F12015", "J12008", "J12094", "J12090"}
            Assert.Contains(Dir & "\26500012345678" & schema & "05100000000110320242650.xml", message)
        Next
        Assert.Empty(Directory.GetFiles(Dir))
    End Sub

    <Fact>
    Public Sub CorrectionsImportsAndUnpaidRowsAreLeftOut()
        ' Table 1 keeps only the ПНП row. Table 2 also drops the ПНП row with the twelve-digit
        ' code, yet the РК and РКР rows left out of table 2 still appear in table 3 with row 7.
        Register("J12015", "01", "1", "03",
            T1(1, "РК", "101", "10", "2") & T1(2, "РКР", "102", "10", "2") & T1(3, "ПНЕУ", "103", "10", "2") & T1(4, "ПНП", "104", "10", "2") &
            T2(1, "10032024", "ВМД", "201", "10", "2", "10", "2") & T2(2, "10032024", "ВМДР", "202", "10", "2", "10", "2") &
            T2(3, "10032024", "ПНЕУ", "203", "10", "2", "10", "2") & T2(4, "10032024", "ПНП", "300000000000", "10", "2", "10", "2") &
            T2(5, "10032024", "РК", "205", "10", "2", "10", "2") & T2(6, "10032024", "РКР", "206", "10", "2", "10", "2") &
            T2(7, "10032024", "ПНП", "207", "10", "2", "10", "2"))
        Open("3")
        Assert.Equal("", Run())
        Dim lines = Appendix("J02151031000000001103")
        Assert.Equal({"104"}, Column(lines, "T1RXXXXG2"))
        Assert.Equal({"207"}, Column(lines, "T2RXXXXG2"))
        Assert.Equal({"205", "206", "207"}, Column(lines, "T3RXXXXG2"))
    End Sub

    <Fact>
    Public Sub FolderButtonFillsZeroCodesFromRegisterName()
        ' The register has no rows and serves only for its file name. With both codes set to 0,
        ' accepting the folder dialog fills them from that name: 12345678 and 2650.
        Register("J12015", "01", "1", "03", "")
        Open("3")
        Find("TextBoxOKPO").Text = "0"
        Find("TextBoxDPI").Text = "0"
        ' The folder dialog opens at the current LabelDir, which is Dir, so its OK button keeps
        ' the same folder.
        Assert.Equal("", Run(Sub() CType(Find("ButtonDir"), Button).PerformClick()))
        Assert.Equal(Dir, Find("LabelDir").Text)
        Assert.Equal("12345678", Find("TextBoxOKPO").Text)
        Assert.Equal("2650", Find("TextBoxDPI").Text)
    End Sub

    <Fact>
    Public Sub EnterWalksTheBoxesInOrder()
        Open("3")
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 1
        CType(Find("CheckBoxFromMes"), CheckBox).Checked = True
        Find("TextBoxNomer2").Text = "02"
        Find("TextBoxNomer3").Text = "03"
        ' The quarter boxes must be visible and filled, or Enter would skip TextBoxNomer2 and
        ' TextBoxNomer3.
        Dim walk = {"TextBoxOKPO", "TextBoxDPI", "TextBoxMonth", "TextBoxYear", "TextBoxNomer", "TextBoxNomer2", "TextBoxNomer3", "TextBoxNomerDod5", "ButtonDo"}
        Dim focused As New List(Of String)
        Find(walk(0)).Focus()
        Assert.Equal("", Run(
            Sub()
                For Each name In walk.Take(walk.Length - 1)
                    ' OnKeyDown is protected, so it is called through reflection, making each box
                    ' react to Enter as if the key were pressed. ButtonDo is never sent Enter, so
                    ' no appendix run starts.
                    GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Find(name), {New KeyEventArgs(Keys.Enter)})
                    focused.Add(Window.ActiveControl.Name)
                Next
            End Sub))
        ' Each Enter must land on the next name in the walk, ending on ButtonDo.
        Assert.Equal(walk.Skip(1), focused)
    End Sub

    <Fact>
    Public Sub InputsAreKeptForTheNextStart()
        ' Load restores whatever an earlier test left in My.Settings; flipping the index and check
        ' box from that state ensures a change is actually saved.
        Window.Show()
        Dim list = CType(Find("ListBoxMesKv"), ListBox), sort = CType(Find("CheckBoxSort"), CheckBox)
        ' Month/quarter and sort the other way than the last start left them.
        Dim index = 1 - list.SelectedIndex, sorted = Not sort.Checked
        ' The period mode is set before the boxes are filled, since switching it rewrites
        ' TextBoxMonth.
        list.SelectedIndex = index
        sort.Checked = sorted
        Dim inputs As New Dictionary(Of String, String) From {
            {"LabelDir", Dir}, {"TextBoxOKPO", "87654321"}, {"TextBoxDPI", "1234"}, {"TextBoxMonth", "2"}, {"TextBoxYear", "2025"},
            {"TextBoxNomer", "04"}, {"TextBoxNomer2", "05"}, {"TextBoxNomer3", "06"}, {"TextBoxNomerDod5", "08"}}
        For Each box In inputs
            Find(box.Key).Text = box.Value
        Next
        ' No register is in the folder, so Run returns the not-found message; the inputs must be
        ' kept anyway.
        Run()
        ' A second window loads the settings just saved, and every box must show what was typed
        ' into the first.
        Using again As New Form1()
            again.Show()
            For Each box In inputs
                Assert.Equal(box.Value, Find(box.Key, again).Text)
            Next
            Assert.Equal(index, CType(Find("ListBoxMesKv", again), ListBox).SelectedIndex)
            Assert.Equal(sorted, CType(Find("CheckBoxSort", again), CheckBox).Checked)
        End Using
    End Sub

    <Fact>
    Public Sub OutOfRangeInputIsRefusedOnLeave()
        Open("13")
        ' The month box refuses 13 when the focus leaves it and shows the range message.
        Assert.Equal("Введіть число від 1 до 12", Run(Sub() LeaveBox("TextBoxMonth")))
        ' With the month back in range, the code box's message is the only one expected on the
        ' next leave.
        Find("TextBoxMonth").Text = "3"
        Find("TextBoxOKPO").Text = "12"
        Assert.Equal("Введіть коректний код ЄРДПОУ (від 6 до 10 знаків)", Run(Sub() LeaveBox("TextBoxOKPO")))
    End Sub

End Class
