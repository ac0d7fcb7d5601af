<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ButtonDir = New System.Windows.Forms.Button()
        Me.GroupBoxDir = New System.Windows.Forms.GroupBox()
        Me.LabelDir = New System.Windows.Forms.Label()
        Me.FolderBrowserDialogDir = New System.Windows.Forms.FolderBrowserDialog()
        Me.ButtonDo = New System.Windows.Forms.Button()
        Me.TextBoxNomer = New System.Windows.Forms.TextBox()
        Me.LabelMon1 = New System.Windows.Forms.Label()
        Me.PanelOPZ = New System.Windows.Forms.Panel()
        Me.CheckBoxSort = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDoKv = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFromMes = New System.Windows.Forms.CheckBox()
        Me.LabelMon3 = New System.Windows.Forms.Label()
        Me.LabelMon2 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LabelMesKv = New System.Windows.Forms.Label()
        Me.ListBoxMesKv = New System.Windows.Forms.ListBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBoxNomerDod5 = New System.Windows.Forms.TextBox()
        Me.TextBoxNomer3 = New System.Windows.Forms.TextBox()
        Me.TextBoxNomer2 = New System.Windows.Forms.TextBox()
        Me.TextBoxYear = New System.Windows.Forms.TextBox()
        Me.TextBoxMonth = New System.Windows.Forms.TextBox()
        Me.TextBoxDPI = New System.Windows.Forms.TextBox()
        Me.TextBoxOKPO = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LabelFile = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelFilePererPred = New System.Windows.Forms.Label()
        Me.LabelFileSpec = New System.Windows.Forms.Label()
        Me.LabelFileSH = New System.Windows.Forms.Label()
        Me.GroupBoxDir.SuspendLayout()
        Me.PanelOPZ.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonDir
        '
        Me.ButtonDir.Location = New System.Drawing.Point(6, 19)
        Me.ButtonDir.Name = "ButtonDir"
        Me.ButtonDir.Size = New System.Drawing.Size(75, 23)
        Me.ButtonDir.TabIndex = 0
        Me.ButtonDir.Text = "Шлях"
        Me.ButtonDir.UseVisualStyleBackColor = True
        '
        'GroupBoxDir
        '
        Me.GroupBoxDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDir.Controls.Add(Me.LabelDir)
        Me.GroupBoxDir.Controls.Add(Me.ButtonDir)
        Me.GroupBoxDir.Location = New System.Drawing.Point(12, 11)
        Me.GroupBoxDir.Name = "GroupBoxDir"
        Me.GroupBoxDir.Size = New System.Drawing.Size(492, 53)
        Me.GroupBoxDir.TabIndex = 0
        Me.GroupBoxDir.TabStop = False
        Me.GroupBoxDir.Text = "Місце зберігання податкових документів"
        '
        'LabelDir
        '
        Me.LabelDir.AutoSize = True
        Me.LabelDir.Location = New System.Drawing.Point(87, 24)
        Me.LabelDir.Name = "LabelDir"
        Me.LabelDir.Size = New System.Drawing.Size(0, 13)
        Me.LabelDir.TabIndex = 1
        '
        'ButtonDo
        '
        Me.ButtonDo.Location = New System.Drawing.Point(14, 283)
        Me.ButtonDo.Name = "ButtonDo"
        Me.ButtonDo.Size = New System.Drawing.Size(75, 23)
        Me.ButtonDo.TabIndex = 4
        Me.ButtonDo.Text = "Виконати"
        Me.ButtonDo.UseVisualStyleBackColor = True
        '
        'TextBoxNomer
        '
        Me.TextBoxNomer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxNomer.Location = New System.Drawing.Point(175, 87)
        Me.TextBoxNomer.Name = "TextBoxNomer"
        Me.TextBoxNomer.Size = New System.Drawing.Size(42, 20)
        Me.TextBoxNomer.TabIndex = 5
        Me.TextBoxNomer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelMon1
        '
        Me.LabelMon1.AutoSize = True
        Me.LabelMon1.Location = New System.Drawing.Point(14, 90)
        Me.LabelMon1.Name = "LabelMon1"
        Me.LabelMon1.Size = New System.Drawing.Size(156, 13)
        Me.LabelMon1.TabIndex = 10
        Me.LabelMon1.Text = "№ реєстра (звітний) у періоді:"
        '
        'PanelOPZ
        '
        Me.PanelOPZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelOPZ.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.PanelOPZ.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelOPZ.Controls.Add(Me.CheckBoxSort)
        Me.PanelOPZ.Controls.Add(Me.CheckBoxDoKv)
        Me.PanelOPZ.Controls.Add(Me.CheckBoxFromMes)
        Me.PanelOPZ.Controls.Add(Me.LabelMon3)
        Me.PanelOPZ.Controls.Add(Me.LabelMon2)
        Me.PanelOPZ.Controls.Add(Me.Label9)
        Me.PanelOPZ.Controls.Add(Me.LabelMesKv)
        Me.PanelOPZ.Controls.Add(Me.ListBoxMesKv)
        Me.PanelOPZ.Controls.Add(Me.Label10)
        Me.PanelOPZ.Controls.Add(Me.TextBoxNomerDod5)
        Me.PanelOPZ.Controls.Add(Me.TextBoxNomer3)
        Me.PanelOPZ.Controls.Add(Me.TextBoxNomer2)
        Me.PanelOPZ.Controls.Add(Me.TextBoxNomer)
        Me.PanelOPZ.Controls.Add(Me.TextBoxYear)
        Me.PanelOPZ.Controls.Add(Me.TextBoxMonth)
        Me.PanelOPZ.Controls.Add(Me.TextBoxDPI)
        Me.PanelOPZ.Controls.Add(Me.TextBoxOKPO)
        Me.PanelOPZ.Controls.Add(Me.Label5)
        Me.PanelOPZ.Controls.Add(Me.Label4)
        Me.PanelOPZ.Controls.Add(Me.Label3)
        Me.PanelOPZ.Controls.Add(Me.LabelMon1)
        Me.PanelOPZ.Location = New System.Drawing.Point(11, 90)
        Me.PanelOPZ.Name = "PanelOPZ"
        Me.PanelOPZ.Size = New System.Drawing.Size(491, 169)
        Me.PanelOPZ.TabIndex = 3
        '
        'CheckBoxSort
        '
        Me.CheckBoxSort.AutoSize = True
        Me.CheckBoxSort.Location = New System.Drawing.Point(17, 142)
        Me.CheckBoxSort.Name = "CheckBoxSort"
        Me.CheckBoxSort.Size = New System.Drawing.Size(115, 17)
        Me.CheckBoxSort.TabIndex = 25
        Me.CheckBoxSort.TabStop = False
        Me.CheckBoxSort.Text = "Сортувати по ІПН"
        Me.CheckBoxSort.UseVisualStyleBackColor = True
        '
        'CheckBoxDoKv
        '
        Me.CheckBoxDoKv.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxDoKv.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxDoKv.Location = New System.Drawing.Point(320, 39)
        Me.CheckBoxDoKv.Name = "CheckBoxDoKv"
        Me.CheckBoxDoKv.Size = New System.Drawing.Size(154, 37)
        Me.CheckBoxDoKv.TabIndex = 24
        Me.CheckBoxDoKv.TabStop = False
        Me.CheckBoxDoKv.Text = "створити квартальний реєстр"
        Me.CheckBoxDoKv.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxDoKv.UseVisualStyleBackColor = True
        Me.CheckBoxDoKv.Visible = False
        '
        'CheckBoxFromMes
        '
        Me.CheckBoxFromMes.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxFromMes.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxFromMes.Location = New System.Drawing.Point(227, 39)
        Me.CheckBoxFromMes.Name = "CheckBoxFromMes"
        Me.CheckBoxFromMes.Size = New System.Drawing.Size(87, 37)
        Me.CheckBoxFromMes.TabIndex = 23
        Me.CheckBoxFromMes.TabStop = False
        Me.CheckBoxFromMes.Text = "з місячних реєстрів"
        Me.CheckBoxFromMes.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBoxFromMes.UseVisualStyleBackColor = True
        '
        'LabelMon3
        '
        Me.LabelMon3.Location = New System.Drawing.Point(333, 89)
        Me.LabelMon3.Name = "LabelMon3"
        Me.LabelMon3.Size = New System.Drawing.Size(61, 14)
        Me.LabelMon3.TabIndex = 22
        Me.LabelMon3.Text = "місяць:"
        Me.LabelMon3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelMon3.Visible = False
        '
        'LabelMon2
        '
        Me.LabelMon2.Location = New System.Drawing.Point(223, 89)
        Me.LabelMon2.Name = "LabelMon2"
        Me.LabelMon2.Size = New System.Drawing.Size(56, 14)
        Me.LabelMon2.TabIndex = 21
        Me.LabelMon2.Text = "місяць:"
        Me.LabelMon2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelMon2.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label9.Location = New System.Drawing.Point(13, 39)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(114, 13)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Тип звітного періоду:"
        '
        'LabelMesKv
        '
        Me.LabelMesKv.AutoSize = True
        Me.LabelMesKv.Location = New System.Drawing.Point(15, 63)
        Me.LabelMesKv.Name = "LabelMesKv"
        Me.LabelMesKv.Size = New System.Drawing.Size(44, 13)
        Me.LabelMesKv.TabIndex = 19
        Me.LabelMesKv.Text = "місяць:"
        Me.LabelMesKv.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ListBoxMesKv
        '
        Me.ListBoxMesKv.BackColor = System.Drawing.SystemColors.HighlightText
        Me.ListBoxMesKv.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ListBoxMesKv.FormattingEnabled = True
        Me.ListBoxMesKv.Items.AddRange(New Object() {"місяць", " квартал"})
        Me.ListBoxMesKv.Location = New System.Drawing.Point(127, 38)
        Me.ListBoxMesKv.Name = "ListBoxMesKv"
        Me.ListBoxMesKv.Size = New System.Drawing.Size(90, 17)
        Me.ListBoxMesKv.TabIndex = 2
        Me.ListBoxMesKv.TabStop = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(14, 111)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(119, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "№ додатка 5 у періоді:"
        '
        'TextBoxNomerDod5
        '
        Me.TextBoxNomerDod5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxNomerDod5.Location = New System.Drawing.Point(175, 108)
        Me.TextBoxNomerDod5.Name = "TextBoxNomerDod5"
        Me.TextBoxNomerDod5.Size = New System.Drawing.Size(42, 20)
        Me.TextBoxNomerDod5.TabIndex = 8
        Me.TextBoxNomerDod5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBoxNomer3
        '
        Me.TextBoxNomer3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxNomer3.Location = New System.Drawing.Point(400, 87)
        Me.TextBoxNomer3.Name = "TextBoxNomer3"
        Me.TextBoxNomer3.Size = New System.Drawing.Size(42, 20)
        Me.TextBoxNomer3.TabIndex = 7
        Me.TextBoxNomer3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBoxNomer2
        '
        Me.TextBoxNomer2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxNomer2.Location = New System.Drawing.Point(285, 87)
        Me.TextBoxNomer2.Name = "TextBoxNomer2"
        Me.TextBoxNomer2.Size = New System.Drawing.Size(42, 20)
        Me.TextBoxNomer2.TabIndex = 6
        Me.TextBoxNomer2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBoxYear
        '
        Me.TextBoxYear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxYear.Location = New System.Drawing.Point(153, 61)
        Me.TextBoxYear.Name = "TextBoxYear"
        Me.TextBoxYear.Size = New System.Drawing.Size(64, 20)
        Me.TextBoxYear.TabIndex = 4
        Me.TextBoxYear.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBoxMonth
        '
        Me.TextBoxMonth.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxMonth.Location = New System.Drawing.Point(77, 61)
        Me.TextBoxMonth.Name = "TextBoxMonth"
        Me.TextBoxMonth.Size = New System.Drawing.Size(32, 20)
        Me.TextBoxMonth.TabIndex = 3
        Me.TextBoxMonth.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBoxDPI
        '
        Me.TextBoxDPI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxDPI.Location = New System.Drawing.Point(279, 7)
        Me.TextBoxDPI.Name = "TextBoxDPI"
        Me.TextBoxDPI.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxDPI.TabIndex = 1
        Me.TextBoxDPI.Tag = "TextBoxDPI"
        Me.TextBoxDPI.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBoxOKPO
        '
        Me.TextBoxOKPO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxOKPO.Location = New System.Drawing.Point(102, 7)
        Me.TextBoxOKPO.Name = "TextBoxOKPO"
        Me.TextBoxOKPO.Size = New System.Drawing.Size(115, 20)
        Me.TextBoxOKPO.TabIndex = 0
        Me.TextBoxOKPO.Tag = "TextBoxOKPO"
        Me.TextBoxOKPO.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Код ЄДРПОУ:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(224, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Код ДПІ:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(126, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "рік:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(118, 16)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Дані платника "
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(150, 73)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(212, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "(Персональні параметри програми OPZ)"
        '
        'LabelFile
        '
        Me.LabelFile.AutoSize = True
        Me.LabelFile.Location = New System.Drawing.Point(6, 16)
        Me.LabelFile.Name = "LabelFile"
        Me.LabelFile.Size = New System.Drawing.Size(0, 13)
        Me.LabelFile.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LabelFilePererPred)
        Me.GroupBox1.Controls.Add(Me.LabelFileSpec)
        Me.GroupBox1.Controls.Add(Me.LabelFile)
        Me.GroupBox1.Controls.Add(Me.LabelFileSH)
        Me.GroupBox1.Location = New System.Drawing.Point(107, 270)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(396, 93)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "файл збережено:"
        '
        'LabelFilePererPred
        '
        Me.LabelFilePererPred.AutoSize = True
        Me.LabelFilePererPred.Location = New System.Drawing.Point(6, 54)
        Me.LabelFilePererPred.Name = "LabelFilePererPred"
        Me.LabelFilePererPred.Size = New System.Drawing.Size(0, 13)
        Me.LabelFilePererPred.TabIndex = 2
        '
        'LabelFileSpec
        '
        Me.LabelFileSpec.AutoSize = True
        Me.LabelFileSpec.Location = New System.Drawing.Point(6, 73)
        Me.LabelFileSpec.Name = "LabelFileSpec"
        Me.LabelFileSpec.Size = New System.Drawing.Size(0, 13)
        Me.LabelFileSpec.TabIndex = 3
        '
        'LabelFileSH
        '
        Me.LabelFileSH.AutoSize = True
        Me.LabelFileSH.Location = New System.Drawing.Point(6, 35)
        Me.LabelFileSH.Name = "LabelFileSH"
        Me.LabelFileSH.Size = New System.Drawing.Size(0, 13)
        Me.LabelFileSH.TabIndex = 1
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(516, 372)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.PanelOPZ)
        Me.Controls.Add(Me.ButtonDo)
        Me.Controls.Add(Me.GroupBoxDir)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Створення додатку 5 з реєстру податкових накладних"
        Me.GroupBoxDir.ResumeLayout(False)
        Me.GroupBoxDir.PerformLayout()
        Me.PanelOPZ.ResumeLayout(False)
        Me.PanelOPZ.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonDir As System.Windows.Forms.Button
    Friend WithEvents GroupBoxDir As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDir As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialogDir As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ButtonDo As System.Windows.Forms.Button
    Friend WithEvents TextBoxNomer As System.Windows.Forms.TextBox
    Friend WithEvents LabelMon1 As System.Windows.Forms.Label
    Friend WithEvents PanelOPZ As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxYear As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMonth As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDPI As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxOKPO As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LabelFile As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNomerDod5 As System.Windows.Forms.TextBox
    Friend WithEvents LabelFileSH As System.Windows.Forms.Label
    Friend WithEvents LabelFilePererPred As System.Windows.Forms.Label
    Friend WithEvents LabelFileSpec As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LabelMesKv As System.Windows.Forms.Label
    Friend WithEvents TextBoxNomer3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxNomer2 As System.Windows.Forms.TextBox
    Friend WithEvents LabelMon3 As System.Windows.Forms.Label
    Friend WithEvents LabelMon2 As System.Windows.Forms.Label
    Friend WithEvents ListBoxMesKv As System.Windows.Forms.ListBox
    Friend WithEvents CheckBoxFromMes As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDoKv As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSort As System.Windows.Forms.CheckBox

End Class
