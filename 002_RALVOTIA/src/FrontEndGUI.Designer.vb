Partial Class FrontEndGUI
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrontEndGUI))
        TextBoxTemplate = New TextBox()
        Button1 = New Button()
        Button2 = New Button()
        Button3 = New Button()
        GroupBox1 = New GroupBox()
        CheckBoxLayerNewVPFreeze = New CheckBox()
        CheckBoxLayerLock = New CheckBox()
        CheckBoxLayerFrozen = New CheckBox()
        CheckBoxLayerON = New CheckBox()
        CheckBoxLayerPlot = New CheckBox()
        CheckBoxLayerTransparancy = New CheckBox()
        CheckBoxLineWeight = New CheckBox()
        CheckBoxLayerLineType = New CheckBox()
        CheckBoxLayerColour = New CheckBox()
        CheckBoxLayerName = New CheckBox()
        OpenFileDialogBrowseForSource = New OpenFileDialog()
        ButtonBrowse2Source = New Button()
        GroupBoxTemplate = New GroupBox()
        Label1 = New Label()
        RadioButtonQNEW = New RadioButton()
        RadioButtonCustom = New RadioButton()
        GroupBox3 = New GroupBox()
        CheckBoxUseLiveTables = New CheckBox()
        CheckBoxGG184 = New CheckBox()
        CheckBoxPurgeNonUniclass = New CheckBox()
        CheckBoxDeleteUnmatchedFilters = New CheckBox()
        CheckBoxLayerFilters = New CheckBox()
        Button4 = New Button()
        Button5 = New Button()
        ButtonLightsCameraAction = New Button()
        Button6 = New Button()
        CheckBoxRenameByHandleMatch = New CheckBox()
        CheckBoxRenameBasedOnObjectDefaults = New CheckBox()
        CheckBoxAddMissingLayers = New CheckBox()
        CheckBoxAddLayersNotLinkedObjectDefaults = New CheckBox()
        CheckBoxUpdateObjectDefaults = New CheckBox()
        CheckBoxChangeEntities = New CheckBox()
        CheckBoxUpdateLayerMods = New CheckBox()
        Button7 = New Button()
        Button8 = New Button()
        CheckBoxEnsureCompliance = New CheckBox()
        GroupBox5 = New GroupBox()
        RadioButtonTEXT = New RadioButton()
        RadioButtonPDF = New RadioButton()
        RadioButtonWord = New RadioButton()
        RadioButtonExcel = New RadioButton()
        RadioButtonHTML = New RadioButton()
        CheckBoxGenerateReport = New CheckBox()
        CheckBoxUpdateDrawing = New CheckBox()
        ButtonBrowseToSetReportFile = New Button()
        TextBoxReportName = New TextBox()
        CheckBoxUpdateLayerProperties = New CheckBox()
        GroupBox6 = New GroupBox()
        CheckBoxMatchRenamedLayers = New CheckBox()
        CheckBoxMatchNewLayers = New CheckBox()
        SaveFileDialogReport = New SaveFileDialog()
        TextBoxNotation = New TextBox()
        Button9 = New Button()
        Button10 = New Button()
        Button11 = New Button()
        GroupBox4 = New GroupBox()
        RadioButtonIgnore = New RadioButton()
        RadioButtonGG184 = New RadioButton()
        RadioButtonUniclass = New RadioButton()
        TextBoxUpdate = New TextBox()
        GroupBox1.SuspendLayout()
        GroupBoxTemplate.SuspendLayout()
        GroupBox3.SuspendLayout()
        GroupBox5.SuspendLayout()
        GroupBox6.SuspendLayout()
        GroupBox4.SuspendLayout()
        SuspendLayout()
        ' 
        ' TextBoxTemplate
        ' 
        TextBoxTemplate.Enabled = False
        TextBoxTemplate.Location = New Point(38, 84)
        TextBoxTemplate.Margin = New Padding(4, 3, 4, 3)
        TextBoxTemplate.Name = "TextBoxTemplate"
        TextBoxTemplate.Size = New Size(380, 23)
        TextBoxTemplate.TabIndex = 2
        TextBoxTemplate.Text = "template file should be updated during form load"
        ' 
        ' Button1
        ' 
        Button1.Enabled = False
        Button1.Location = New Point(397, 603)
        Button1.Margin = New Padding(4, 3, 4, 3)
        Button1.Name = "Button1"
        Button1.Size = New Size(298, 35)
        Button1.TabIndex = 2
        Button1.Text = "Update Current Mapping Table"
        Button1.UseVisualStyleBackColor = True
        ' 
        ' Button2
        ' 
        Button2.Enabled = False
        Button2.Location = New Point(593, 483)
        Button2.Margin = New Padding(4, 3, 4, 3)
        Button2.Name = "Button2"
        Button2.Size = New Size(117, 55)
        Button2.TabIndex = 3
        Button2.Text = "GO BABY GO"
        Button2.UseVisualStyleBackColor = True
        ' 
        ' Button3
        ' 
        Button3.Enabled = False
        Button3.Location = New Point(454, 492)
        Button3.Margin = New Padding(4, 3, 4, 3)
        Button3.Name = "Button3"
        Button3.Size = New Size(93, 53)
        Button3.TabIndex = 4
        Button3.Text = "FILTERS ONLY"
        Button3.UseVisualStyleBackColor = True
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(CheckBoxLayerNewVPFreeze)
        GroupBox1.Controls.Add(CheckBoxLayerLock)
        GroupBox1.Controls.Add(CheckBoxLayerFrozen)
        GroupBox1.Controls.Add(CheckBoxLayerON)
        GroupBox1.Controls.Add(CheckBoxLayerPlot)
        GroupBox1.Controls.Add(CheckBoxLayerTransparancy)
        GroupBox1.Controls.Add(CheckBoxLineWeight)
        GroupBox1.Controls.Add(CheckBoxLayerLineType)
        GroupBox1.Controls.Add(CheckBoxLayerColour)
        GroupBox1.Controls.Add(CheckBoxLayerName)
        GroupBox1.Location = New Point(498, 13)
        GroupBox1.Margin = New Padding(4, 3, 4, 3)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New Padding(4, 3, 4, 3)
        GroupBox1.Size = New Size(374, 121)
        GroupBox1.TabIndex = 6
        GroupBox1.TabStop = False
        GroupBox1.Text = "Properties to be taken from Source"
        ' 
        ' CheckBoxLayerNewVPFreeze
        ' 
        CheckBoxLayerNewVPFreeze.AutoSize = True
        CheckBoxLayerNewVPFreeze.ForeColor = SystemColors.ControlText
        CheckBoxLayerNewVPFreeze.Location = New Point(218, 87)
        CheckBoxLayerNewVPFreeze.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerNewVPFreeze.Name = "CheckBoxLayerNewVPFreeze"
        CheckBoxLayerNewVPFreeze.Size = New Size(103, 19)
        CheckBoxLayerNewVPFreeze.TabIndex = 21
        CheckBoxLayerNewVPFreeze.Text = "New VP Freeze"
        CheckBoxLayerNewVPFreeze.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerLock
        ' 
        CheckBoxLayerLock.AutoSize = True
        CheckBoxLayerLock.ForeColor = SystemColors.ControlText
        CheckBoxLayerLock.Location = New Point(218, 27)
        CheckBoxLayerLock.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerLock.Name = "CheckBoxLayerLock"
        CheckBoxLayerLock.Size = New Size(51, 19)
        CheckBoxLayerLock.TabIndex = 19
        CheckBoxLayerLock.Text = "Lock"
        CheckBoxLayerLock.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerFrozen
        ' 
        CheckBoxLayerFrozen.AutoSize = True
        CheckBoxLayerFrozen.ForeColor = SystemColors.ControlText
        CheckBoxLayerFrozen.Location = New Point(218, 57)
        CheckBoxLayerFrozen.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerFrozen.Name = "CheckBoxLayerFrozen"
        CheckBoxLayerFrozen.Size = New Size(61, 19)
        CheckBoxLayerFrozen.TabIndex = 20
        CheckBoxLayerFrozen.Text = "Frozen"
        CheckBoxLayerFrozen.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerON
        ' 
        CheckBoxLayerON.AutoSize = True
        CheckBoxLayerON.ForeColor = SystemColors.ControlText
        CheckBoxLayerON.Location = New Point(304, 27)
        CheckBoxLayerON.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerON.Name = "CheckBoxLayerON"
        CheckBoxLayerON.Size = New Size(42, 19)
        CheckBoxLayerON.TabIndex = 22
        CheckBoxLayerON.Text = "On"
        CheckBoxLayerON.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerPlot
        ' 
        CheckBoxLayerPlot.AutoSize = True
        CheckBoxLayerPlot.Checked = True
        CheckBoxLayerPlot.CheckState = CheckState.Checked
        CheckBoxLayerPlot.ForeColor = SystemColors.ControlText
        CheckBoxLayerPlot.Location = New Point(20, 87)
        CheckBoxLayerPlot.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerPlot.Name = "CheckBoxLayerPlot"
        CheckBoxLayerPlot.Size = New Size(50, 19)
        CheckBoxLayerPlot.TabIndex = 15
        CheckBoxLayerPlot.Text = " Plot"
        CheckBoxLayerPlot.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerTransparancy
        ' 
        CheckBoxLayerTransparancy.AutoSize = True
        CheckBoxLayerTransparancy.Checked = True
        CheckBoxLayerTransparancy.CheckState = CheckState.Checked
        CheckBoxLayerTransparancy.ForeColor = SystemColors.ControlText
        CheckBoxLayerTransparancy.Location = New Point(111, 87)
        CheckBoxLayerTransparancy.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerTransparancy.Name = "CheckBoxLayerTransparancy"
        CheckBoxLayerTransparancy.Size = New Size(95, 19)
        CheckBoxLayerTransparancy.TabIndex = 18
        CheckBoxLayerTransparancy.Text = "Transparency"
        CheckBoxLayerTransparancy.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLineWeight
        ' 
        CheckBoxLineWeight.AutoSize = True
        CheckBoxLineWeight.Checked = True
        CheckBoxLineWeight.CheckState = CheckState.Checked
        CheckBoxLineWeight.ForeColor = SystemColors.ControlText
        CheckBoxLineWeight.Location = New Point(111, 57)
        CheckBoxLineWeight.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLineWeight.Name = "CheckBoxLineWeight"
        CheckBoxLineWeight.Size = New Size(86, 19)
        CheckBoxLineWeight.TabIndex = 17
        CheckBoxLineWeight.Text = "LineWeight"
        CheckBoxLineWeight.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerLineType
        ' 
        CheckBoxLayerLineType.AutoSize = True
        CheckBoxLayerLineType.ForeColor = SystemColors.ControlText
        CheckBoxLayerLineType.Location = New Point(111, 27)
        CheckBoxLayerLineType.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerLineType.Name = "CheckBoxLayerLineType"
        CheckBoxLayerLineType.Size = New Size(72, 19)
        CheckBoxLayerLineType.TabIndex = 16
        CheckBoxLayerLineType.Text = "LineType"
        CheckBoxLayerLineType.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerColour
        ' 
        CheckBoxLayerColour.AutoSize = True
        CheckBoxLayerColour.Checked = True
        CheckBoxLayerColour.CheckState = CheckState.Checked
        CheckBoxLayerColour.ForeColor = SystemColors.ControlText
        CheckBoxLayerColour.Location = New Point(20, 57)
        CheckBoxLayerColour.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerColour.Name = "CheckBoxLayerColour"
        CheckBoxLayerColour.Size = New Size(62, 19)
        CheckBoxLayerColour.TabIndex = 14
        CheckBoxLayerColour.Text = "Colour"
        CheckBoxLayerColour.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerName
        ' 
        CheckBoxLayerName.AutoSize = True
        CheckBoxLayerName.Checked = True
        CheckBoxLayerName.CheckState = CheckState.Checked
        CheckBoxLayerName.ForeColor = SystemColors.ControlText
        CheckBoxLayerName.Location = New Point(20, 27)
        CheckBoxLayerName.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerName.Name = "CheckBoxLayerName"
        CheckBoxLayerName.Size = New Size(58, 19)
        CheckBoxLayerName.TabIndex = 13
        CheckBoxLayerName.Text = "Name"
        CheckBoxLayerName.UseVisualStyleBackColor = True
        ' 
        ' OpenFileDialogBrowseForSource
        ' 
        OpenFileDialogBrowseForSource.Filter = "Template files (*.dwt)|*.dwt|Drawing files (*.dwg)|*.dwg"
        OpenFileDialogBrowseForSource.Title = "Select a template of a drawing"
        ' 
        ' ButtonBrowse2Source
        ' 
        ButtonBrowse2Source.Enabled = False
        ButtonBrowse2Source.Image = CType(resources.GetObject("ButtonBrowse2Source.Image"), Image)
        ButtonBrowse2Source.Location = New Point(425, 77)
        ButtonBrowse2Source.Margin = New Padding(4, 3, 4, 3)
        ButtonBrowse2Source.Name = "ButtonBrowse2Source"
        ButtonBrowse2Source.Size = New Size(33, 30)
        ButtonBrowse2Source.TabIndex = 3
        ButtonBrowse2Source.UseVisualStyleBackColor = True
        ' 
        ' GroupBoxTemplate
        ' 
        GroupBoxTemplate.Controls.Add(Label1)
        GroupBoxTemplate.Controls.Add(RadioButtonQNEW)
        GroupBoxTemplate.Controls.Add(RadioButtonCustom)
        GroupBoxTemplate.Controls.Add(ButtonBrowse2Source)
        GroupBoxTemplate.Controls.Add(TextBoxTemplate)
        GroupBoxTemplate.Location = New Point(14, 13)
        GroupBoxTemplate.Margin = New Padding(4, 3, 4, 3)
        GroupBoxTemplate.Name = "GroupBoxTemplate"
        GroupBoxTemplate.Padding = New Padding(4, 3, 4, 3)
        GroupBoxTemplate.Size = New Size(466, 121)
        GroupBoxTemplate.TabIndex = 8
        GroupBoxTemplate.TabStop = False
        GroupBoxTemplate.Text = "Source Template"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(762, 208)
        Label1.Name = "Label1"
        Label1.Size = New Size(41, 15)
        Label1.TabIndex = 9
        Label1.Text = "Label1"
        ' 
        ' RadioButtonQNEW
        ' 
        RadioButtonQNEW.AutoSize = True
        RadioButtonQNEW.Checked = True
        RadioButtonQNEW.Location = New Point(17, 27)
        RadioButtonQNEW.Margin = New Padding(4, 3, 4, 3)
        RadioButtonQNEW.Name = "RadioButtonQNEW"
        RadioButtonQNEW.Size = New Size(154, 19)
        RadioButtonQNEW.TabIndex = 0
        RadioButtonQNEW.TabStop = True
        RadioButtonQNEW.Text = "Current QNEW Template"
        RadioButtonQNEW.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonCustom
        ' 
        RadioButtonCustom.AutoSize = True
        RadioButtonCustom.Location = New Point(17, 52)
        RadioButtonCustom.Margin = New Padding(4, 3, 4, 3)
        RadioButtonCustom.Name = "RadioButtonCustom"
        RadioButtonCustom.Size = New Size(179, 19)
        RadioButtonCustom.TabIndex = 1
        RadioButtonCustom.Text = "Custom Template or Drawing"
        RadioButtonCustom.UseVisualStyleBackColor = True
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(CheckBoxUseLiveTables)
        GroupBox3.Controls.Add(CheckBoxGG184)
        GroupBox3.Controls.Add(CheckBoxPurgeNonUniclass)
        GroupBox3.Controls.Add(CheckBoxDeleteUnmatchedFilters)
        GroupBox3.Controls.Add(CheckBoxLayerFilters)
        GroupBox3.Location = New Point(500, 145)
        GroupBox3.Margin = New Padding(4, 3, 4, 3)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Padding = New Padding(4, 3, 4, 3)
        GroupBox3.Size = New Size(372, 167)
        GroupBox3.TabIndex = 11
        GroupBox3.TabStop = False
        GroupBox3.Text = "Other Options"
        ' 
        ' CheckBoxUseLiveTables
        ' 
        CheckBoxUseLiveTables.AutoSize = True
        CheckBoxUseLiveTables.Checked = True
        CheckBoxUseLiveTables.CheckState = CheckState.Checked
        CheckBoxUseLiveTables.Location = New Point(18, 81)
        CheckBoxUseLiveTables.Margin = New Padding(4, 3, 4, 3)
        CheckBoxUseLiveTables.Name = "CheckBoxUseLiveTables"
        CheckBoxUseLiveTables.Size = New Size(291, 19)
        CheckBoxUseLiveTables.TabIndex = 26
        CheckBoxUseLiveTables.Text = "Check that Layers have valid Uniclass specification"
        CheckBoxUseLiveTables.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxGG184
        ' 
        CheckBoxGG184.AutoSize = True
        CheckBoxGG184.Enabled = False
        CheckBoxGG184.Location = New Point(18, 131)
        CheckBoxGG184.Margin = New Padding(4, 3, 4, 3)
        CheckBoxGG184.Name = "CheckBoxGG184"
        CheckBoxGG184.Size = New Size(290, 19)
        CheckBoxGG184.TabIndex = 27
        CheckBoxGG184.Text = "Rename unresolved Uniclass 2015 layers to GG184 "
        CheckBoxGG184.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxPurgeNonUniclass
        ' 
        CheckBoxPurgeNonUniclass.AutoSize = True
        CheckBoxPurgeNonUniclass.Checked = True
        CheckBoxPurgeNonUniclass.CheckState = CheckState.Checked
        CheckBoxPurgeNonUniclass.Location = New Point(18, 106)
        CheckBoxPurgeNonUniclass.Margin = New Padding(4, 3, 4, 3)
        CheckBoxPurgeNonUniclass.Name = "CheckBoxPurgeNonUniclass"
        CheckBoxPurgeNonUniclass.Size = New Size(280, 19)
        CheckBoxPurgeNonUniclass.TabIndex = 25
        CheckBoxPurgeNonUniclass.Text = "Purge unused layers that do not match standard"
        CheckBoxPurgeNonUniclass.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxDeleteUnmatchedFilters
        ' 
        CheckBoxDeleteUnmatchedFilters.AutoSize = True
        CheckBoxDeleteUnmatchedFilters.Checked = True
        CheckBoxDeleteUnmatchedFilters.CheckState = CheckState.Checked
        CheckBoxDeleteUnmatchedFilters.Location = New Point(18, 56)
        CheckBoxDeleteUnmatchedFilters.Margin = New Padding(4, 3, 4, 3)
        CheckBoxDeleteUnmatchedFilters.Name = "CheckBoxDeleteUnmatchedFilters"
        CheckBoxDeleteUnmatchedFilters.Size = New Size(158, 19)
        CheckBoxDeleteUnmatchedFilters.TabIndex = 24
        CheckBoxDeleteUnmatchedFilters.Text = "Delete Unmatched Filters"
        CheckBoxDeleteUnmatchedFilters.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxLayerFilters
        ' 
        CheckBoxLayerFilters.AutoSize = True
        CheckBoxLayerFilters.Checked = True
        CheckBoxLayerFilters.CheckState = CheckState.Checked
        CheckBoxLayerFilters.Location = New Point(18, 31)
        CheckBoxLayerFilters.Margin = New Padding(4, 3, 4, 3)
        CheckBoxLayerFilters.Name = "CheckBoxLayerFilters"
        CheckBoxLayerFilters.Size = New Size(129, 19)
        CheckBoxLayerFilters.TabIndex = 23
        CheckBoxLayerFilters.Text = "Update Layer Filters"
        CheckBoxLayerFilters.UseVisualStyleBackColor = True
        ' 
        ' Button4
        ' 
        Button4.Enabled = False
        Button4.Location = New Point(608, 438)
        Button4.Margin = New Padding(4, 3, 4, 3)
        Button4.Name = "Button4"
        Button4.Size = New Size(102, 35)
        Button4.TabIndex = 12
        Button4.Text = "To GG184"
        Button4.UseVisualStyleBackColor = True
        ' 
        ' Button5
        ' 
        Button5.Enabled = False
        Button5.Location = New Point(935, 446)
        Button5.Margin = New Padding(4, 3, 4, 3)
        Button5.Name = "Button5"
        Button5.Size = New Size(54, 35)
        Button5.TabIndex = 13
        Button5.Text = "ROCK"
        Button5.UseVisualStyleBackColor = True
        ' 
        ' ButtonLightsCameraAction
        ' 
        ButtonLightsCameraAction.Location = New Point(535, 325)
        ButtonLightsCameraAction.Margin = New Padding(4, 3, 4, 3)
        ButtonLightsCameraAction.Name = "ButtonLightsCameraAction"
        ButtonLightsCameraAction.Size = New Size(322, 51)
        ButtonLightsCameraAction.TabIndex = 28
        ButtonLightsCameraAction.Text = "Process"
        ButtonLightsCameraAction.UseVisualStyleBackColor = True
        ' 
        ' Button6
        ' 
        Button6.Enabled = False
        Button6.Location = New Point(479, 552)
        Button6.Margin = New Padding(4, 3, 4, 3)
        Button6.Name = "Button6"
        Button6.Size = New Size(55, 35)
        Button6.TabIndex = 18
        Button6.Text = "TEST"
        Button6.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxRenameByHandleMatch
        ' 
        CheckBoxRenameByHandleMatch.AutoSize = True
        CheckBoxRenameByHandleMatch.Checked = True
        CheckBoxRenameByHandleMatch.CheckState = CheckState.Checked
        CheckBoxRenameByHandleMatch.Location = New Point(733, 402)
        CheckBoxRenameByHandleMatch.Margin = New Padding(4, 3, 4, 3)
        CheckBoxRenameByHandleMatch.Name = "CheckBoxRenameByHandleMatch"
        CheckBoxRenameByHandleMatch.Size = New Size(154, 19)
        CheckBoxRenameByHandleMatch.TabIndex = 19
        CheckBoxRenameByHandleMatch.Text = "RenameByHandleMatch"
        CheckBoxRenameByHandleMatch.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxRenameBasedOnObjectDefaults
        ' 
        CheckBoxRenameBasedOnObjectDefaults.AutoSize = True
        CheckBoxRenameBasedOnObjectDefaults.Checked = True
        CheckBoxRenameBasedOnObjectDefaults.CheckState = CheckState.Checked
        CheckBoxRenameBasedOnObjectDefaults.Location = New Point(733, 429)
        CheckBoxRenameBasedOnObjectDefaults.Margin = New Padding(4, 3, 4, 3)
        CheckBoxRenameBasedOnObjectDefaults.Name = "CheckBoxRenameBasedOnObjectDefaults"
        CheckBoxRenameBasedOnObjectDefaults.Size = New Size(194, 19)
        CheckBoxRenameBasedOnObjectDefaults.TabIndex = 20
        CheckBoxRenameBasedOnObjectDefaults.Text = "RenameBasedOnObjectDefaults"
        CheckBoxRenameBasedOnObjectDefaults.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxAddMissingLayers
        ' 
        CheckBoxAddMissingLayers.AutoSize = True
        CheckBoxAddMissingLayers.Checked = True
        CheckBoxAddMissingLayers.CheckState = CheckState.Checked
        CheckBoxAddMissingLayers.Location = New Point(733, 455)
        CheckBoxAddMissingLayers.Margin = New Padding(4, 3, 4, 3)
        CheckBoxAddMissingLayers.Name = "CheckBoxAddMissingLayers"
        CheckBoxAddMissingLayers.Size = New Size(122, 19)
        CheckBoxAddMissingLayers.TabIndex = 21
        CheckBoxAddMissingLayers.Text = "AddMissingLayers"
        CheckBoxAddMissingLayers.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxAddLayersNotLinkedObjectDefaults
        ' 
        CheckBoxAddLayersNotLinkedObjectDefaults.AutoSize = True
        CheckBoxAddLayersNotLinkedObjectDefaults.Location = New Point(733, 482)
        CheckBoxAddLayersNotLinkedObjectDefaults.Margin = New Padding(4, 3, 4, 3)
        CheckBoxAddLayersNotLinkedObjectDefaults.Name = "CheckBoxAddLayersNotLinkedObjectDefaults"
        CheckBoxAddLayersNotLinkedObjectDefaults.Size = New Size(209, 19)
        CheckBoxAddLayersNotLinkedObjectDefaults.TabIndex = 22
        CheckBoxAddLayersNotLinkedObjectDefaults.Text = "AddLayersNotLinkedObjectDefault"
        CheckBoxAddLayersNotLinkedObjectDefaults.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxUpdateObjectDefaults
        ' 
        CheckBoxUpdateObjectDefaults.AutoSize = True
        CheckBoxUpdateObjectDefaults.Checked = True
        CheckBoxUpdateObjectDefaults.CheckState = CheckState.Checked
        CheckBoxUpdateObjectDefaults.FlatStyle = FlatStyle.System
        CheckBoxUpdateObjectDefaults.ForeColor = Color.Cornsilk
        CheckBoxUpdateObjectDefaults.Location = New Point(733, 508)
        CheckBoxUpdateObjectDefaults.Margin = New Padding(4, 3, 4, 3)
        CheckBoxUpdateObjectDefaults.Name = "CheckBoxUpdateObjectDefaults"
        CheckBoxUpdateObjectDefaults.Size = New Size(148, 20)
        CheckBoxUpdateObjectDefaults.TabIndex = 23
        CheckBoxUpdateObjectDefaults.Text = "UpdateObjectDefaults"
        CheckBoxUpdateObjectDefaults.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxChangeEntities
        ' 
        CheckBoxChangeEntities.AutoSize = True
        CheckBoxChangeEntities.Checked = True
        CheckBoxChangeEntities.CheckState = CheckState.Checked
        CheckBoxChangeEntities.FlatStyle = FlatStyle.System
        CheckBoxChangeEntities.ForeColor = Color.Cornsilk
        CheckBoxChangeEntities.Location = New Point(733, 532)
        CheckBoxChangeEntities.Margin = New Padding(4, 3, 4, 3)
        CheckBoxChangeEntities.Name = "CheckBoxChangeEntities"
        CheckBoxChangeEntities.Size = New Size(111, 20)
        CheckBoxChangeEntities.TabIndex = 24
        CheckBoxChangeEntities.Text = "ChangeEntities"
        CheckBoxChangeEntities.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxUpdateLayerMods
        ' 
        CheckBoxUpdateLayerMods.AutoSize = True
        CheckBoxUpdateLayerMods.Checked = True
        CheckBoxUpdateLayerMods.CheckState = CheckState.Checked
        CheckBoxUpdateLayerMods.FlatStyle = FlatStyle.System
        CheckBoxUpdateLayerMods.ForeColor = Color.Cornsilk
        CheckBoxUpdateLayerMods.Location = New Point(732, 560)
        CheckBoxUpdateLayerMods.Margin = New Padding(4, 3, 4, 3)
        CheckBoxUpdateLayerMods.Name = "CheckBoxUpdateLayerMods"
        CheckBoxUpdateLayerMods.Size = New Size(169, 20)
        CheckBoxUpdateLayerMods.TabIndex = 25
        CheckBoxUpdateLayerMods.Text = "UpdateLayerModsIfFound"
        CheckBoxUpdateLayerMods.UseVisualStyleBackColor = True
        ' 
        ' Button7
        ' 
        Button7.Enabled = False
        Button7.Location = New Point(263, 492)
        Button7.Margin = New Padding(4, 3, 4, 3)
        Button7.Name = "Button7"
        Button7.Size = New Size(117, 55)
        Button7.TabIndex = 26
        Button7.Text = "Button7"
        Button7.UseVisualStyleBackColor = True
        ' 
        ' Button8
        ' 
        Button8.Enabled = False
        Button8.Location = New Point(593, 541)
        Button8.Margin = New Padding(4, 3, 4, 3)
        Button8.Name = "Button8"
        Button8.Size = New Size(117, 55)
        Button8.TabIndex = 27
        Button8.Text = "Button8"
        Button8.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxEnsureCompliance
        ' 
        CheckBoxEnsureCompliance.AutoSize = True
        CheckBoxEnsureCompliance.Checked = True
        CheckBoxEnsureCompliance.CheckState = CheckState.Checked
        CheckBoxEnsureCompliance.FlatStyle = FlatStyle.System
        CheckBoxEnsureCompliance.ForeColor = Color.Cornsilk
        CheckBoxEnsureCompliance.Location = New Point(732, 589)
        CheckBoxEnsureCompliance.Margin = New Padding(4, 3, 4, 3)
        CheckBoxEnsureCompliance.Name = "CheckBoxEnsureCompliance"
        CheckBoxEnsureCompliance.Size = New Size(206, 20)
        CheckBoxEnsureCompliance.TabIndex = 29
        CheckBoxEnsureCompliance.Text = "EnsureLayerStandardCompliance"
        CheckBoxEnsureCompliance.UseVisualStyleBackColor = True
        ' 
        ' GroupBox5
        ' 
        GroupBox5.Controls.Add(RadioButtonTEXT)
        GroupBox5.Controls.Add(RadioButtonPDF)
        GroupBox5.Controls.Add(RadioButtonWord)
        GroupBox5.Controls.Add(RadioButtonExcel)
        GroupBox5.Controls.Add(RadioButtonHTML)
        GroupBox5.Controls.Add(CheckBoxGenerateReport)
        GroupBox5.Controls.Add(CheckBoxUpdateDrawing)
        GroupBox5.Controls.Add(ButtonBrowseToSetReportFile)
        GroupBox5.Controls.Add(TextBoxReportName)
        GroupBox5.Location = New Point(14, 145)
        GroupBox5.Margin = New Padding(4, 3, 4, 3)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Padding = New Padding(4, 3, 4, 3)
        GroupBox5.Size = New Size(466, 167)
        GroupBox5.TabIndex = 31
        GroupBox5.TabStop = False
        GroupBox5.Text = "Reporting Tools"
        ' 
        ' RadioButtonTEXT
        ' 
        RadioButtonTEXT.AutoSize = True
        RadioButtonTEXT.Enabled = False
        RadioButtonTEXT.Location = New Point(343, 72)
        RadioButtonTEXT.Margin = New Padding(4, 3, 4, 3)
        RadioButtonTEXT.Name = "RadioButtonTEXT"
        RadioButtonTEXT.Size = New Size(64, 19)
        RadioButtonTEXT.TabIndex = 10
        RadioButtonTEXT.Text = "TextFile"
        RadioButtonTEXT.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonPDF
        ' 
        RadioButtonPDF.AutoSize = True
        RadioButtonPDF.Enabled = False
        RadioButtonPDF.Location = New Point(276, 72)
        RadioButtonPDF.Margin = New Padding(4, 3, 4, 3)
        RadioButtonPDF.Name = "RadioButtonPDF"
        RadioButtonPDF.Size = New Size(46, 19)
        RadioButtonPDF.TabIndex = 9
        RadioButtonPDF.Text = "PDF"
        RadioButtonPDF.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonWord
        ' 
        RadioButtonWord.AutoSize = True
        RadioButtonWord.Enabled = False
        RadioButtonWord.Location = New Point(201, 72)
        RadioButtonWord.Margin = New Padding(4, 3, 4, 3)
        RadioButtonWord.Name = "RadioButtonWord"
        RadioButtonWord.Size = New Size(54, 19)
        RadioButtonWord.TabIndex = 8
        RadioButtonWord.Text = "Word"
        RadioButtonWord.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonExcel
        ' 
        RadioButtonExcel.AutoSize = True
        RadioButtonExcel.Enabled = False
        RadioButtonExcel.Location = New Point(119, 72)
        RadioButtonExcel.Margin = New Padding(4, 3, 4, 3)
        RadioButtonExcel.Name = "RadioButtonExcel"
        RadioButtonExcel.Size = New Size(52, 19)
        RadioButtonExcel.TabIndex = 7
        RadioButtonExcel.Text = "Excel"
        RadioButtonExcel.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonHTML
        ' 
        RadioButtonHTML.AutoSize = True
        RadioButtonHTML.Checked = True
        RadioButtonHTML.Cursor = Cursors.Cross
        RadioButtonHTML.Enabled = False
        RadioButtonHTML.Location = New Point(18, 72)
        RadioButtonHTML.Margin = New Padding(4, 3, 4, 3)
        RadioButtonHTML.Name = "RadioButtonHTML"
        RadioButtonHTML.Size = New Size(75, 19)
        RadioButtonHTML.TabIndex = 6
        RadioButtonHTML.TabStop = True
        RadioButtonHTML.Text = "WebPage"
        RadioButtonHTML.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxGenerateReport
        ' 
        CheckBoxGenerateReport.AutoSize = True
        CheckBoxGenerateReport.Checked = True
        CheckBoxGenerateReport.CheckState = CheckState.Checked
        CheckBoxGenerateReport.Location = New Point(166, 31)
        CheckBoxGenerateReport.Margin = New Padding(4, 3, 4, 3)
        CheckBoxGenerateReport.Name = "CheckBoxGenerateReport"
        CheckBoxGenerateReport.Size = New Size(111, 19)
        CheckBoxGenerateReport.TabIndex = 5
        CheckBoxGenerateReport.Text = "Generate Report"
        CheckBoxGenerateReport.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxUpdateDrawing
        ' 
        CheckBoxUpdateDrawing.AutoSize = True
        CheckBoxUpdateDrawing.Checked = True
        CheckBoxUpdateDrawing.CheckState = CheckState.Checked
        CheckBoxUpdateDrawing.Location = New Point(18, 31)
        CheckBoxUpdateDrawing.Margin = New Padding(4, 3, 4, 3)
        CheckBoxUpdateDrawing.Name = "CheckBoxUpdateDrawing"
        CheckBoxUpdateDrawing.Size = New Size(111, 19)
        CheckBoxUpdateDrawing.TabIndex = 4
        CheckBoxUpdateDrawing.Text = "Update Drawing"
        CheckBoxUpdateDrawing.UseVisualStyleBackColor = True
        ' 
        ' ButtonBrowseToSetReportFile
        ' 
        ButtonBrowseToSetReportFile.Enabled = False
        ButtonBrowseToSetReportFile.Image = CType(resources.GetObject("ButtonBrowseToSetReportFile.Image"), Image)
        ButtonBrowseToSetReportFile.Location = New Point(425, 108)
        ButtonBrowseToSetReportFile.Margin = New Padding(4, 3, 4, 3)
        ButtonBrowseToSetReportFile.Name = "ButtonBrowseToSetReportFile"
        ButtonBrowseToSetReportFile.Size = New Size(33, 30)
        ButtonBrowseToSetReportFile.TabIndex = 12
        ButtonBrowseToSetReportFile.UseVisualStyleBackColor = True
        ' 
        ' TextBoxReportName
        ' 
        TextBoxReportName.Enabled = False
        TextBoxReportName.Location = New Point(18, 113)
        TextBoxReportName.Margin = New Padding(4, 3, 4, 3)
        TextBoxReportName.Name = "TextBoxReportName"
        TextBoxReportName.Size = New Size(399, 23)
        TextBoxReportName.TabIndex = 11
        TextBoxReportName.Text = "suggested temp location appears on load"
        ' 
        ' CheckBoxUpdateLayerProperties
        ' 
        CheckBoxUpdateLayerProperties.AutoSize = True
        CheckBoxUpdateLayerProperties.Checked = True
        CheckBoxUpdateLayerProperties.CheckState = CheckState.Checked
        CheckBoxUpdateLayerProperties.FlatStyle = FlatStyle.System
        CheckBoxUpdateLayerProperties.ForeColor = Color.Cornsilk
        CheckBoxUpdateLayerProperties.Location = New Point(732, 616)
        CheckBoxUpdateLayerProperties.Margin = New Padding(4, 3, 4, 3)
        CheckBoxUpdateLayerProperties.Name = "CheckBoxUpdateLayerProperties"
        CheckBoxUpdateLayerProperties.Size = New Size(151, 20)
        CheckBoxUpdateLayerProperties.TabIndex = 32
        CheckBoxUpdateLayerProperties.Text = "UpdateLayerProperties"
        CheckBoxUpdateLayerProperties.UseVisualStyleBackColor = True
        ' 
        ' GroupBox6
        ' 
        GroupBox6.Controls.Add(CheckBoxMatchRenamedLayers)
        GroupBox6.Controls.Add(CheckBoxMatchNewLayers)
        GroupBox6.Location = New Point(14, 479)
        GroupBox6.Margin = New Padding(4, 3, 4, 3)
        GroupBox6.Name = "GroupBox6"
        GroupBox6.Padding = New Padding(4, 3, 4, 3)
        GroupBox6.Size = New Size(210, 103)
        GroupBox6.TabIndex = 33
        GroupBox6.TabStop = False
        GroupBox6.Text = "Layer Property Match"
        ' 
        ' CheckBoxMatchRenamedLayers
        ' 
        CheckBoxMatchRenamedLayers.AutoSize = True
        CheckBoxMatchRenamedLayers.Checked = True
        CheckBoxMatchRenamedLayers.CheckState = CheckState.Checked
        CheckBoxMatchRenamedLayers.Location = New Point(18, 65)
        CheckBoxMatchRenamedLayers.Margin = New Padding(4, 3, 4, 3)
        CheckBoxMatchRenamedLayers.Name = "CheckBoxMatchRenamedLayers"
        CheckBoxMatchRenamedLayers.Size = New Size(112, 19)
        CheckBoxMatchRenamedLayers.TabIndex = 2
        CheckBoxMatchRenamedLayers.Text = "Renamed Layers"
        CheckBoxMatchRenamedLayers.UseVisualStyleBackColor = True
        ' 
        ' CheckBoxMatchNewLayers
        ' 
        CheckBoxMatchNewLayers.AutoSize = True
        CheckBoxMatchNewLayers.Checked = True
        CheckBoxMatchNewLayers.CheckState = CheckState.Checked
        CheckBoxMatchNewLayers.Location = New Point(18, 35)
        CheckBoxMatchNewLayers.Margin = New Padding(4, 3, 4, 3)
        CheckBoxMatchNewLayers.Name = "CheckBoxMatchNewLayers"
        CheckBoxMatchNewLayers.Size = New Size(103, 19)
        CheckBoxMatchNewLayers.TabIndex = 0
        CheckBoxMatchNewLayers.Text = "Missing Layers"
        CheckBoxMatchNewLayers.UseVisualStyleBackColor = True
        ' 
        ' SaveFileDialogReport
        ' 
        SaveFileDialogReport.Filter = "Web Page (*.html)|*.html|Excel (*.xls)|*.xls|Word (*.doc)|*.doc|PDF (*.pdf)|*.pdf|TextFile (*.txt)|*.txt"
        SaveFileDialogReport.Title = "Save Report File As..."
        ' 
        ' TextBoxNotation
        ' 
        TextBoxNotation.Location = New Point(481, 463)
        TextBoxNotation.Margin = New Padding(4, 3, 4, 3)
        TextBoxNotation.Name = "TextBoxNotation"
        TextBoxNotation.Size = New Size(229, 23)
        TextBoxNotation.TabIndex = 34
        TextBoxNotation.Text = "Zz_10_20"
        ' 
        ' Button9
        ' 
        Button9.Enabled = False
        Button9.Location = New Point(82, 603)
        Button9.Margin = New Padding(4, 3, 4, 3)
        Button9.Name = "Button9"
        Button9.Size = New Size(298, 62)
        Button9.TabIndex = 35
        Button9.Text = "Check Last Column in Mapping table for Uniclass Compliant. Note: Download tables first"
        Button9.UseVisualStyleBackColor = True
        ' 
        ' Button10
        ' 
        Button10.Enabled = False
        Button10.Location = New Point(530, 654)
        Button10.Margin = New Padding(4, 3, 4, 3)
        Button10.Name = "Button10"
        Button10.Size = New Size(216, 35)
        Button10.TabIndex = 36
        Button10.Text = "OBJECT DEFAULTS LIST"
        Button10.UseVisualStyleBackColor = True
        ' 
        ' Button11
        ' 
        Button11.Enabled = False
        Button11.Location = New Point(895, 654)
        Button11.Margin = New Padding(4, 3, 4, 3)
        Button11.Name = "Button11"
        Button11.Size = New Size(216, 35)
        Button11.TabIndex = 37
        Button11.Text = "Change Intersection Default"
        Button11.UseVisualStyleBackColor = True
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(RadioButtonIgnore)
        GroupBox4.Controls.Add(RadioButtonGG184)
        GroupBox4.Controls.Add(RadioButtonUniclass)
        GroupBox4.Location = New Point(12, 403)
        GroupBox4.Margin = New Padding(4, 3, 4, 3)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Padding = New Padding(4, 3, 4, 3)
        GroupBox4.Size = New Size(467, 70)
        GroupBox4.TabIndex = 38
        GroupBox4.TabStop = False
        GroupBox4.Text = "Layering Standards"
        ' 
        ' RadioButtonIgnore
        ' 
        RadioButtonIgnore.AutoSize = True
        RadioButtonIgnore.Location = New Point(318, 31)
        RadioButtonIgnore.Name = "RadioButtonIgnore"
        RadioButtonIgnore.Size = New Size(114, 19)
        RadioButtonIgnore.TabIndex = 2
        RadioButtonIgnore.TabStop = True
        RadioButtonIgnore.Text = "Ignore Standards"
        RadioButtonIgnore.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonGG184
        ' 
        RadioButtonGG184.AutoSize = True
        RadioButtonGG184.Location = New Point(157, 31)
        RadioButtonGG184.Name = "RadioButtonGG184"
        RadioButtonGG184.Size = New Size(141, 19)
        RadioButtonGG184.TabIndex = 1
        RadioButtonGG184.TabStop = True
        RadioButtonGG184.Text = "DMRB GG184 Uniclass"
        RadioButtonGG184.UseVisualStyleBackColor = True
        ' 
        ' RadioButtonUniclass
        ' 
        RadioButtonUniclass.AutoSize = True
        RadioButtonUniclass.Location = New Point(19, 31)
        RadioButtonUniclass.Name = "RadioButtonUniclass"
        RadioButtonUniclass.Size = New Size(120, 19)
        RadioButtonUniclass.TabIndex = 0
        RadioButtonUniclass.Text = "NBS Uniclass 2015"
        RadioButtonUniclass.UseVisualStyleBackColor = True
        ' 
        ' TextBoxUpdate
        ' 
        TextBoxUpdate.Location = New Point(510, 403)
        TextBoxUpdate.Name = "TextBoxUpdate"
        TextBoxUpdate.Size = New Size(200, 23)
        TextBoxUpdate.TabIndex = 39
        TextBoxUpdate.Text = "C-Zz_80_85-M_2DTree_Hatch"
        ' 
        ' FrontEndGUI
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(881, 391)
        Controls.Add(TextBoxUpdate)
        Controls.Add(GroupBox4)
        Controls.Add(Button11)
        Controls.Add(Button10)
        Controls.Add(Button9)
        Controls.Add(TextBoxNotation)
        Controls.Add(GroupBox6)
        Controls.Add(CheckBoxUpdateLayerProperties)
        Controls.Add(GroupBox5)
        Controls.Add(GroupBox3)
        Controls.Add(CheckBoxEnsureCompliance)
        Controls.Add(Button8)
        Controls.Add(Button7)
        Controls.Add(CheckBoxUpdateLayerMods)
        Controls.Add(CheckBoxChangeEntities)
        Controls.Add(CheckBoxUpdateObjectDefaults)
        Controls.Add(CheckBoxAddLayersNotLinkedObjectDefaults)
        Controls.Add(CheckBoxAddMissingLayers)
        Controls.Add(CheckBoxRenameBasedOnObjectDefaults)
        Controls.Add(CheckBoxRenameByHandleMatch)
        Controls.Add(Button6)
        Controls.Add(ButtonLightsCameraAction)
        Controls.Add(Button5)
        Controls.Add(Button4)
        Controls.Add(GroupBoxTemplate)
        Controls.Add(GroupBox1)
        Controls.Add(Button3)
        Controls.Add(Button2)
        Controls.Add(Button1)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Margin = New Padding(4, 3, 4, 3)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FrontEndGUI"
        Text = "UKIE Layer Update Tool 2027"
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        GroupBoxTemplate.ResumeLayout(False)
        GroupBoxTemplate.PerformLayout()
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        GroupBox5.ResumeLayout(False)
        GroupBox5.PerformLayout()
        GroupBox6.ResumeLayout(False)
        GroupBox6.PerformLayout()
        GroupBox4.ResumeLayout(False)
        GroupBox4.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
