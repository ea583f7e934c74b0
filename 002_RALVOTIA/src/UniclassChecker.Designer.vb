<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UniclassChecker
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UniclassChecker))
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonTEXT = New System.Windows.Forms.RadioButton()
        Me.RadioButtonPDF = New System.Windows.Forms.RadioButton()
        Me.RadioButtonWord = New System.Windows.Forms.RadioButton()
        Me.RadioButtonExcel = New System.Windows.Forms.RadioButton()
        Me.RadioButtonHTML = New System.Windows.Forms.RadioButton()
        Me.ButtonBrowseToSetReportFile = New System.Windows.Forms.Button()
        Me.TextBoxReportName = New System.Windows.Forms.TextBox()
        Me.CheckBoxNBSTables = New System.Windows.Forms.CheckBox()
        Me.ButtonCreateReport = New System.Windows.Forms.Button()
        Me.SaveFileDialogReport = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxRespectCase = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFormatOnly = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonFullListingsReport = New System.Windows.Forms.RadioButton()
        Me.RadioButtonDetailedReport = New System.Windows.Forms.RadioButton()
        Me.RadioButtonBasicReport = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBoxChooseStandard = New System.Windows.Forms.GroupBox()
        Me.RadioButtonGG184 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonUniclass = New System.Windows.Forms.RadioButton()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TextBoxCheckGG184 = New System.Windows.Forms.TextBox()
        Me.TextBoxUniclass = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBoxChooseStandard.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.RadioButtonTEXT)
        Me.GroupBox5.Controls.Add(Me.RadioButtonPDF)
        Me.GroupBox5.Controls.Add(Me.RadioButtonWord)
        Me.GroupBox5.Controls.Add(Me.RadioButtonExcel)
        Me.GroupBox5.Controls.Add(Me.RadioButtonHTML)
        Me.GroupBox5.Controls.Add(Me.ButtonBrowseToSetReportFile)
        Me.GroupBox5.Controls.Add(Me.TextBoxReportName)
        Me.GroupBox5.Location = New System.Drawing.Point(12, 189)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox5.Size = New System.Drawing.Size(469, 109)
        Me.GroupBox5.TabIndex = 32
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Report Location \ Type"
        '
        'RadioButtonTEXT
        '
        Me.RadioButtonTEXT.AutoSize = True
        Me.RadioButtonTEXT.Location = New System.Drawing.Point(342, 36)
        Me.RadioButtonTEXT.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonTEXT.Name = "RadioButtonTEXT"
        Me.RadioButtonTEXT.Size = New System.Drawing.Size(64, 19)
        Me.RadioButtonTEXT.TabIndex = 42
        Me.RadioButtonTEXT.Text = "TextFile"
        Me.RadioButtonTEXT.UseVisualStyleBackColor = True
        '
        'RadioButtonPDF
        '
        Me.RadioButtonPDF.AutoSize = True
        Me.RadioButtonPDF.Location = New System.Drawing.Point(275, 36)
        Me.RadioButtonPDF.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonPDF.Name = "RadioButtonPDF"
        Me.RadioButtonPDF.Size = New System.Drawing.Size(46, 19)
        Me.RadioButtonPDF.TabIndex = 41
        Me.RadioButtonPDF.Text = "PDF"
        Me.RadioButtonPDF.UseVisualStyleBackColor = True
        '
        'RadioButtonWord
        '
        Me.RadioButtonWord.AutoSize = True
        Me.RadioButtonWord.Location = New System.Drawing.Point(200, 36)
        Me.RadioButtonWord.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonWord.Name = "RadioButtonWord"
        Me.RadioButtonWord.Size = New System.Drawing.Size(54, 19)
        Me.RadioButtonWord.TabIndex = 40
        Me.RadioButtonWord.Text = "Word"
        Me.RadioButtonWord.UseVisualStyleBackColor = True
        '
        'RadioButtonExcel
        '
        Me.RadioButtonExcel.AutoSize = True
        Me.RadioButtonExcel.Location = New System.Drawing.Point(118, 36)
        Me.RadioButtonExcel.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonExcel.Name = "RadioButtonExcel"
        Me.RadioButtonExcel.Size = New System.Drawing.Size(52, 19)
        Me.RadioButtonExcel.TabIndex = 39
        Me.RadioButtonExcel.Text = "Excel"
        Me.RadioButtonExcel.UseVisualStyleBackColor = True
        '
        'RadioButtonHTML
        '
        Me.RadioButtonHTML.AutoSize = True
        Me.RadioButtonHTML.Checked = True
        Me.RadioButtonHTML.Cursor = System.Windows.Forms.Cursors.Cross
        Me.RadioButtonHTML.Location = New System.Drawing.Point(16, 36)
        Me.RadioButtonHTML.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonHTML.Name = "RadioButtonHTML"
        Me.RadioButtonHTML.Size = New System.Drawing.Size(75, 19)
        Me.RadioButtonHTML.TabIndex = 38
        Me.RadioButtonHTML.TabStop = True
        Me.RadioButtonHTML.Text = "WebPage"
        Me.RadioButtonHTML.UseVisualStyleBackColor = True
        '
        'ButtonBrowseToSetReportFile
        '
        Me.ButtonBrowseToSetReportFile.Image = CType(resources.GetObject("ButtonBrowseToSetReportFile.Image"), System.Drawing.Image)
        Me.ButtonBrowseToSetReportFile.Location = New System.Drawing.Point(428, 62)
        Me.ButtonBrowseToSetReportFile.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonBrowseToSetReportFile.Name = "ButtonBrowseToSetReportFile"
        Me.ButtonBrowseToSetReportFile.Size = New System.Drawing.Size(33, 30)
        Me.ButtonBrowseToSetReportFile.TabIndex = 37
        Me.ButtonBrowseToSetReportFile.UseVisualStyleBackColor = True
        '
        'TextBoxReportName
        '
        Me.TextBoxReportName.Enabled = False
        Me.TextBoxReportName.Location = New System.Drawing.Point(19, 69)
        Me.TextBoxReportName.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TextBoxReportName.Name = "TextBoxReportName"
        Me.TextBoxReportName.Size = New System.Drawing.Size(390, 23)
        Me.TextBoxReportName.TabIndex = 33
        Me.TextBoxReportName.Text = "suggested temp location appears on load"
        '
        'CheckBoxNBSTables
        '
        Me.CheckBoxNBSTables.AutoSize = True
        Me.CheckBoxNBSTables.Location = New System.Drawing.Point(16, 72)
        Me.CheckBoxNBSTables.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.CheckBoxNBSTables.Name = "CheckBoxNBSTables"
        Me.CheckBoxNBSTables.Size = New System.Drawing.Size(165, 19)
        Me.CheckBoxNBSTables.TabIndex = 30
        Me.CheckBoxNBSTables.Text = "Validate via live NBS tables"
        Me.CheckBoxNBSTables.UseVisualStyleBackColor = True
        '
        'ButtonCreateReport
        '
        Me.ButtonCreateReport.Location = New System.Drawing.Point(45, 315)
        Me.ButtonCreateReport.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButtonCreateReport.Name = "ButtonCreateReport"
        Me.ButtonCreateReport.Size = New System.Drawing.Size(410, 57)
        Me.ButtonCreateReport.TabIndex = 33
        Me.ButtonCreateReport.Text = "Generate Report"
        Me.ButtonCreateReport.UseVisualStyleBackColor = True
        '
        'SaveFileDialogReport
        '
        Me.SaveFileDialogReport.Filter = "Web Page (*.html)|*.html|Excel (*.xls)|*.xls|Word (*.doc)|*.doc|PDF (*.pdf)|*.pdf" &
    "|TextFile (*.txt)|*.txt"
        Me.SaveFileDialogReport.Title = "Save Report File As..."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBoxRespectCase)
        Me.GroupBox1.Controls.Add(Me.CheckBoxNBSTables)
        Me.GroupBox1.Controls.Add(Me.CheckBoxFormatOnly)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 76)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(211, 107)
        Me.GroupBox1.TabIndex = 34
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Checks and Methods"
        '
        'CheckBoxRespectCase
        '
        Me.CheckBoxRespectCase.AutoSize = True
        Me.CheckBoxRespectCase.Checked = True
        Me.CheckBoxRespectCase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxRespectCase.Location = New System.Drawing.Point(16, 22)
        Me.CheckBoxRespectCase.Name = "CheckBoxRespectCase"
        Me.CheckBoxRespectCase.Size = New System.Drawing.Size(119, 19)
        Me.CheckBoxRespectCase.TabIndex = 43
        Me.CheckBoxRespectCase.Text = "Respect Text Case"
        Me.CheckBoxRespectCase.UseVisualStyleBackColor = True
        '
        'CheckBoxFormatOnly
        '
        Me.CheckBoxFormatOnly.AutoSize = True
        Me.CheckBoxFormatOnly.Location = New System.Drawing.Point(16, 47)
        Me.CheckBoxFormatOnly.Name = "CheckBoxFormatOnly"
        Me.CheckBoxFormatOnly.Size = New System.Drawing.Size(171, 19)
        Me.CheckBoxFormatOnly.TabIndex = 44
        Me.CheckBoxFormatOnly.Text = "Format Only (ignore tables)"
        Me.CheckBoxFormatOnly.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioButtonFullListingsReport)
        Me.GroupBox2.Controls.Add(Me.RadioButtonDetailedReport)
        Me.GroupBox2.Controls.Add(Me.RadioButtonBasicReport)
        Me.GroupBox2.Location = New System.Drawing.Point(241, 76)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Size = New System.Drawing.Size(240, 107)
        Me.GroupBox2.TabIndex = 35
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Report Type"
        '
        'RadioButtonFullListingsReport
        '
        Me.RadioButtonFullListingsReport.AutoSize = True
        Me.RadioButtonFullListingsReport.Location = New System.Drawing.Point(21, 72)
        Me.RadioButtonFullListingsReport.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonFullListingsReport.Name = "RadioButtonFullListingsReport"
        Me.RadioButtonFullListingsReport.Size = New System.Drawing.Size(118, 19)
        Me.RadioButtonFullListingsReport.TabIndex = 2
        Me.RadioButtonFullListingsReport.Text = "Full Layer Listings"
        Me.RadioButtonFullListingsReport.UseVisualStyleBackColor = True
        '
        'RadioButtonDetailedReport
        '
        Me.RadioButtonDetailedReport.AutoSize = True
        Me.RadioButtonDetailedReport.Location = New System.Drawing.Point(21, 47)
        Me.RadioButtonDetailedReport.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonDetailedReport.Name = "RadioButtonDetailedReport"
        Me.RadioButtonDetailedReport.Size = New System.Drawing.Size(171, 19)
        Me.RadioButtonDetailedReport.TabIndex = 1
        Me.RadioButtonDetailedReport.Text = "Non-Compliancy (Detailed)"
        Me.RadioButtonDetailedReport.UseVisualStyleBackColor = True
        '
        'RadioButtonBasicReport
        '
        Me.RadioButtonBasicReport.AutoSize = True
        Me.RadioButtonBasicReport.Checked = True
        Me.RadioButtonBasicReport.Location = New System.Drawing.Point(21, 22)
        Me.RadioButtonBasicReport.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonBasicReport.Name = "RadioButtonBasicReport"
        Me.RadioButtonBasicReport.Size = New System.Drawing.Size(155, 19)
        Me.RadioButtonBasicReport.TabIndex = 0
        Me.RadioButtonBasicReport.TabStop = True
        Me.RadioButtonBasicReport.Text = "Non-Compliancy (Basic)"
        Me.RadioButtonBasicReport.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 396)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(137, 57)
        Me.Button1.TabIndex = 36
        Me.Button1.Text = "Download latest NBS Tables"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(163, 394)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(168, 61)
        Me.Button2.TabIndex = 37
        Me.Button2.Text = "Check each Object default matches a valid Layer"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'GroupBoxChooseStandard
        '
        Me.GroupBoxChooseStandard.Controls.Add(Me.RadioButtonGG184)
        Me.GroupBoxChooseStandard.Controls.Add(Me.RadioButtonUniclass)
        Me.GroupBoxChooseStandard.Location = New System.Drawing.Point(14, 12)
        Me.GroupBoxChooseStandard.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxChooseStandard.Name = "GroupBoxChooseStandard"
        Me.GroupBoxChooseStandard.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBoxChooseStandard.Size = New System.Drawing.Size(467, 58)
        Me.GroupBoxChooseStandard.TabIndex = 38
        Me.GroupBoxChooseStandard.TabStop = False
        Me.GroupBoxChooseStandard.Text = "Standard"
        '
        'RadioButtonGG184
        '
        Me.RadioButtonGG184.AutoSize = True
        Me.RadioButtonGG184.Location = New System.Drawing.Point(180, 22)
        Me.RadioButtonGG184.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonGG184.Name = "RadioButtonGG184"
        Me.RadioButtonGG184.Size = New System.Drawing.Size(239, 19)
        Me.RadioButtonGG184.TabIndex = 39
        Me.RadioButtonGG184.Text = "Standards for Highways (DMRB) - GG184"
        Me.RadioButtonGG184.UseVisualStyleBackColor = True
        '
        'RadioButtonUniclass
        '
        Me.RadioButtonUniclass.AutoSize = True
        Me.RadioButtonUniclass.Checked = True
        Me.RadioButtonUniclass.Cursor = System.Windows.Forms.Cursors.Cross
        Me.RadioButtonUniclass.Location = New System.Drawing.Point(17, 22)
        Me.RadioButtonUniclass.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.RadioButtonUniclass.Name = "RadioButtonUniclass"
        Me.RadioButtonUniclass.Size = New System.Drawing.Size(120, 19)
        Me.RadioButtonUniclass.TabIndex = 38
        Me.RadioButtonUniclass.TabStop = True
        Me.RadioButtonUniclass.Text = "NBS Uniclass 2015"
        Me.RadioButtonUniclass.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(602, 393)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(151, 23)
        Me.Button3.TabIndex = 39
        Me.Button3.Text = "Check GG1184 code"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TextBoxCheckGG184
        '
        Me.TextBoxCheckGG184.Location = New System.Drawing.Point(339, 394)
        Me.TextBoxCheckGG184.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TextBoxCheckGG184.Name = "TextBoxCheckGG184"
        Me.TextBoxCheckGG184.Size = New System.Drawing.Size(256, 23)
        Me.TextBoxCheckGG184.TabIndex = 40
        Me.TextBoxCheckGG184.Text = "C-Ac1575-M-GeologicalConcrete"
        '
        'TextBoxUniclass
        '
        Me.TextBoxUniclass.Location = New System.Drawing.Point(339, 423)
        Me.TextBoxUniclass.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TextBoxUniclass.Name = "TextBoxUniclass"
        Me.TextBoxUniclass.Size = New System.Drawing.Size(256, 23)
        Me.TextBoxUniclass.TabIndex = 41
        Me.TextBoxUniclass.Text = "C-Ac_15_75_45-M_GeologicalConcrete"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(602, 422)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(151, 23)
        Me.Button4.TabIndex = 42
        Me.Button4.Text = "Check Uniclass code"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'UniclassChecker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(495, 390)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.TextBoxUniclass)
        Me.Controls.Add(Me.TextBoxCheckGG184)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.GroupBoxChooseStandard)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ButtonCreateReport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UniclassChecker"
        Me.Text = "UKIE Layer Compliance Utility"
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBoxChooseStandard.ResumeLayout(False)
        Me.GroupBoxChooseStandard.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents ButtonBrowseToSetReportFile As Button
    Friend WithEvents TextBoxReportName As TextBox
    Friend WithEvents CheckBoxNBSTables As CheckBox
    Friend WithEvents ButtonCreateReport As Button
    Friend WithEvents SaveFileDialogReport As SaveFileDialog
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RadioButtonFullListingsReport As RadioButton
    Friend WithEvents RadioButtonDetailedReport As RadioButton
    Friend WithEvents RadioButtonBasicReport As RadioButton
    Friend WithEvents Button1 As Button
    Friend WithEvents RadioButtonTEXT As RadioButton
    Friend WithEvents RadioButtonPDF As RadioButton
    Friend WithEvents RadioButtonWord As RadioButton
    Friend WithEvents RadioButtonExcel As RadioButton
    Friend WithEvents RadioButtonHTML As RadioButton
    Friend WithEvents Button2 As Button
    Friend WithEvents GroupBoxChooseStandard As GroupBox
    Friend WithEvents RadioButtonGG184 As RadioButton
    Friend WithEvents RadioButtonUniclass As RadioButton
    Friend WithEvents Button3 As Button
    Friend WithEvents TextBoxCheckGG184 As TextBox
    Friend WithEvents TextBoxUniclass As TextBox
    Friend WithEvents Button4 As Button
    Friend WithEvents CheckBoxRespectCase As CheckBox
    Friend WithEvents CheckBoxFormatOnly As CheckBox
End Class
