Imports System.Configuration
Imports System.Reflection
Imports Dodatok5

' Drives the real Form1 as a user would: registers written into a temporary folder, the boxes
' filled in, "Виконати" clicked, the appendix file read back. All tests stay in this one class, so
' xunit runs them one after another.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Win1251 As Encoding = Encoding.GetEncoding(1251)
    Private ReadOnly Form As New Form1()

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Directory.Delete(Dir, True)
    End Sub

    Private Function Find(name As String) As Control
        Return Form.Controls.Find(name, True)(0)
    End Function

    ' Shows the form (its Load restores My.Settings), then fills in the payer data and the folder.
    Private Sub Open(month As String, Optional nomer As String = "01")
        Form.Show()
        Find("LabelDir").Text = Dir
        Find("TextBoxOKPO").Text = "12345678"
        Find("TextBoxDPI").Text = "2650"
        Find("TextBoxYear").Text = "2024"
        Find("TextBoxMonth").Text = month
        Find("TextBoxNomer").Text = nomer
        Find("TextBoxNomerDod5").Text = "01"
        CType(Find("ListBoxMesKv"), ListBox).SelectedIndex = 0
        CType(Find("CheckBoxSort"), CheckBox).Checked = False
    End Sub

    ' Clicks "Виконати" and returns the text of any message box it showed, closing the box.
    Private Function Run() As String
        Dim shown As String = ""
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot Form).ToList()
                    ' Mono's message box keeps its text in this field.
                    shown &= box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                    box.Close()
                Next
            End Sub
        timer.Start()
        CType(Find("ButtonDo"), Button).PerformClick()
        timer.Dispose()
        Return shown
    End Function

    ' Writes a register named as the program looks it up: DPI + code + schema + "05100" + "00000" +
    ' register № + period type + month + year + DPI.
    Private Sub Register(schema As String, nomer As String, type As String, month As String, rows As String)
        Dim boss = If(schema = "F12015", "<HFO>Іваненко</HFO>", "<HBOS>Іваненко</HBOS>")
        File.WriteAllText(Path.Combine(Dir, "26500012345678" & schema & "0510000000" & nomer & type & month & "20242650.xml"),
            "<?xml version=""1.0"" encoding=""windows-1251""?>" & vbLf &
            "<DECLAR xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:noNamespaceSchemaLocation=""" & schema & "05.xsd"">" & vbLf &
            vbTab & "<DECLARHEAD>" & vbLf &
            vbTab & vbTab & "<C_DOC>" & Left(schema, 3) & "</C_DOC>" & vbLf &
            vbTab & vbTab & "<C_DOC_SUB>" & Right(schema, 3) & "</C_DOC_SUB>" & vbLf &
            vbTab & vbTab & "<C_DOC_VER>5</C_DOC_VER>" & vbLf &
            vbTab & vbTab & "<C_DOC_CNT>1</C_DOC_CNT>" & vbLf &
            vbTab & vbTab & "<PERIOD_MONTH>" & Val(month) & "</PERIOD_MONTH>" & vbLf &
            vbTab & vbTab & "<PERIOD_TYPE>" & type & "</PERIOD_TYPE>" & vbLf &
            vbTab & "</DECLARHEAD>" & vbLf &
            vbTab & "<DECLARBODY>" & vbLf &
            vbTab & vbTab & "<HNAME>ТОВ Тест</HNAME>" & vbLf &
            vbTab & vbTab & "<HTIN>99999999</HTIN>" & vbLf &
            vbTab & vbTab & "<HNPDV>123456789012</HNPDV>" & vbLf &
            vbTab & vbTab & "<HDDGVUM>01012024</HDDGVUM>" & vbLf &
            vbTab & vbTab & "<HNDGVUM>5</HNDGVUM>" & vbLf &
            rows &
            vbTab & vbTab & boss & vbLf &
            vbTab & vbTab & "<HBUH>Петренко</HBUH>" & vbLf &
            vbTab & vbTab & "<HFILL>01012024</HFILL>" & vbLf &
            vbTab & "</DECLARBODY>" & vbLf &
            "</DECLAR>" & vbLf, Win1251)
    End Sub

    ' One row of table 1 (issued invoices): type G4, buyer code G6 (Nothing: a nil cell), sum G8, tax G9.
    Private Shared Function T1(row As Integer, type As String, code As String, sum As String, tax As String) As String
        Dim cell = Function(g As String, v As String) If(v Is Nothing,
            "<T1RXXXXG" & g & " xsi:nil=""true"" ROWNUM=""" & row & """/>" & vbLf,
            "<T1RXXXXG" & g & " ROWNUM=""" & row & """>" & v & "</T1RXXXXG" & g & ">" & vbLf)
        Return cell("4", type) & cell("6", code) & cell("8", sum) & cell("9", tax)
    End Function

    ' One row of table 2 (received invoices): date G3D, type G5, seller code G7, G9/G10, G13/G14.
    Private Shared Function T2(row As Integer, day As String, type As String, code As String, sum As String, tax As String, Optional sumNo As String = Nothing, Optional taxNo As String = Nothing) As String
        Dim cell = Function(g As String, v As String) If(v Is Nothing,
            "<T2RXXXXG" & g & " xsi:nil=""true"" ROWNUM=""" & row & """/>" & vbLf,
            "<T2RXXXXG" & g & " ROWNUM=""" & row & """>" & v & "</T2RXXXXG" & g & ">" & vbLf)
        Return cell("3D", day) & cell("5", type) & cell("7", code) & cell("9", sum) & cell("10", tax) & cell("13", sumNo) & cell("14", taxNo)
    End Function

    ' The appendix file's lines, without their indentation.
    Private Function Appendix(name As String) As String()
        Return File.ReadAllLines(Path.Combine(Dir, "26500012345678" & name & "20242650.xml"), Win1251).Select(Function(l) l.Trim()).ToArray()
    End Function

    ' The lines of one table column, e.g. Column(lines, "T1RXXXXG2") → {"200", "100"}.
    Private Shared Function Column(lines As String(), tag As String) As String()
        Return lines.Where(Function(l) l.StartsWith("<" & tag & " ")).Select(Function(l) l.Substring(l.IndexOf(">") + 1).Split("<"c)(0)).ToArray()
    End Function

    <Fact>
    Public Sub FormLoadsItsInputsFromMySettings()
        Dim settings = CType(GetType(Form1).Assembly.GetType("Dodatok5.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings("Nomer") = CByte(1)
        settings("NomerDod5") = CByte(7)
        settings("KodOKPO") = 123456.0
        settings("IndexListBoxMesKv") = CByte(1)
        settings("SortTIN") = True
        Form.Show()
        Assert.Equal("Створення додатку 5 з реєстру податкових накладних (1.29.21)", Form.Text)
        Assert.Equal("01", Find("TextBoxNomer").Text)
        Assert.Equal("07", Find("TextBoxNomerDod5").Text)
        Assert.Equal("00123456", Find("TextBoxOKPO").Text)
        Assert.Equal("квартал:", Find("LabelMesKv").Text)
        Assert.True(CType(Find("CheckBoxSort"), CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub MonthRegisterGivesAppendixFile()
        Register("J12015", "01", "1", "03",
            T1(1, "ПНП", "200", "100.4", "20.1") & T1(2, "ПНП", "100", "50", "10") &
            T1(3, "ПНП", "200", "10", "2") & T1(4, "ПНП", Nothing, "40", "8") &
            T2(1, "15022024", "ПНП", "555", "200", "40") & T2(2, "10032024", "ПНП", "555", "100", "20", "30", "6"))
        Open("3")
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
        Assert.Equal(Path.Combine(Dir, "26500012345678J0215103100000000110320242650.xml"), Find("LabelFile").Text.Replace("\", "/"))
    End Sub

End Class
