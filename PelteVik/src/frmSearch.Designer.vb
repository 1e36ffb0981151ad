<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnSearch = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.btnBack = New System.Windows.Forms.Button
        Me.TabName = New System.Windows.Forms.TabPage
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtControllerName = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.TabID = New System.Windows.Forms.TabPage
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtID = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.TabAdd = New System.Windows.Forms.TabPage
        Me.optTCP_Add = New System.Windows.Forms.RadioButton
        Me.optBioFloProAB_Add = New System.Windows.Forms.RadioButton
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.cmbPort = New System.Windows.Forms.ComboBox
        Me.optModbus_Add = New System.Windows.Forms.RadioButton
        Me.optAfs_Add = New System.Windows.Forms.RadioButton
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.TabEdit = New System.Windows.Forms.TabPage
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtCtrlName = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.TabSearch = New System.Windows.Forms.TabPage
        Me.Label6 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblFound = New System.Windows.Forms.Label
        Me.lstFound = New System.Windows.Forms.ListBox
        Me.TabStatus = New System.Windows.Forms.TabPage
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtWait = New System.Windows.Forms.TextBox
        Me.txtRngHigh = New System.Windows.Forms.TextBox
        Me.txtRngLow = New System.Windows.Forms.TextBox
        Me.cmbPorts = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.optAFS = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.optBioFloProAB = New System.Windows.Forms.RadioButton
        Me.optModbus = New System.Windows.Forms.RadioButton
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.TabIP = New System.Windows.Forms.TabPage
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.TabControl2.SuspendLayout()
        Me.TabName.SuspendLayout()
        Me.TabID.SuspendLayout()
        Me.TabAdd.SuspendLayout()
        Me.TabEdit.SuspendLayout()
        Me.TabSearch.SuspendLayout()
        Me.TabStatus.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabIP.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSearch
        '
        Me.btnSearch.AutoSize = True
        Me.btnSearch.Location = New System.Drawing.Point(291, 254)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 1
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.AutoSize = True
        Me.btnClose.Location = New System.Drawing.Point(372, 254)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage3)
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Location = New System.Drawing.Point(24, 161)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(235, 107)
        Me.TabControl2.TabIndex = 17
        '
        'TabPage3
        '
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(227, 81)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(227, 81)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(44, 115)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(95, 48)
        Me.TextBox1.TabIndex = 16
        Me.TextBox1.Text = "Please wait while the Comm Port list is populated..."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(361, 119)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "to"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(383, 117)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(41, 20)
        Me.TextBox2.TabIndex = 14
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(316, 117)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(39, 20)
        Me.TextBox3.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(303, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(86, 13)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "with ID in Range"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(176, 138)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(115, 17)
        Me.RadioButton1.TabIndex = 11
        Me.RadioButton1.Text = "Modbus Controllers"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Location = New System.Drawing.Point(176, 115)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(97, 17)
        Me.RadioButton2.TabIndex = 10
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "AFS Controllers"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(176, 161)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(84, 17)
        Me.RadioButton3.TabIndex = 9
        Me.RadioButton3.Text = "BioFloProAB"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(164, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(19, 13)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "for"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(31, 88)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Search on"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(49, 116)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(90, 21)
        Me.ComboBox1.TabIndex = 6
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(21, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(346, 57)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Welcome to the QUAVOVEX OPC Server controller search wizard.  The wizard will search f" & _
            "or connected QUAVOVEX controllers."
        '
        'btnBack
        '
        Me.btnBack.AutoSize = True
        Me.btnBack.Location = New System.Drawing.Point(210, 254)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.TabIndex = 20
        Me.btnBack.Text = "Back"
        Me.btnBack.UseVisualStyleBackColor = True
        Me.btnBack.Visible = False
        '
        'TabName
        '
        Me.TabName.Controls.Add(Me.Label20)
        Me.TabName.Controls.Add(Me.txtControllerName)
        Me.TabName.Controls.Add(Me.Label21)
        Me.TabName.Location = New System.Drawing.Point(4, 22)
        Me.TabName.Name = "TabName"
        Me.TabName.Padding = New System.Windows.Forms.Padding(3)
        Me.TabName.Size = New System.Drawing.Size(452, 226)
        Me.TabName.TabIndex = 5
        Me.TabName.Text = "TabName"
        Me.TabName.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(15, 13)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(392, 55)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "Controller Name:  The Wizard automatically generates a controller name based on t" & _
            "he communications protocol and the controller ID number.  You may change the nam" & _
            "e to any other unique name."
        '
        'txtControllerName
        '
        Me.txtControllerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtControllerName.Location = New System.Drawing.Point(181, 123)
        Me.txtControllerName.Name = "txtControllerName"
        Me.txtControllerName.Size = New System.Drawing.Size(124, 20)
        Me.txtControllerName.TabIndex = 16
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(61, 126)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(92, 18)
        Me.Label21.TabIndex = 15
        Me.Label21.Text = "Controller Name:"
        '
        'TabID
        '
        Me.TabID.Controls.Add(Me.Label17)
        Me.TabID.Controls.Add(Me.txtID)
        Me.TabID.Controls.Add(Me.Label18)
        Me.TabID.Controls.Add(Me.Label19)
        Me.TabID.Location = New System.Drawing.Point(4, 22)
        Me.TabID.Name = "TabID"
        Me.TabID.Padding = New System.Windows.Forms.Padding(3)
        Me.TabID.Size = New System.Drawing.Size(452, 226)
        Me.TabID.TabIndex = 4
        Me.TabID.Text = "TabID"
        Me.TabID.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(16, 12)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(344, 30)
        Me.Label17.TabIndex = 18
        Me.Label17.Text = "Controller ID "
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(187, 119)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(64, 20)
        Me.txtID.TabIndex = 17
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(107, 122)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(74, 20)
        Me.Label18.TabIndex = 16
        Me.Label18.Text = "Controller ID:"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(29, 51)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(226, 48)
        Me.Label19.TabIndex = 15
        Me.Label19.Text = "Enter the controller ID number.  Each controller on the same Comm Port must have " & _
            "a unique ID number."
        '
        'TabAdd
        '
        Me.TabAdd.Controls.Add(Me.optTCP_Add)
        Me.TabAdd.Controls.Add(Me.optBioFloProAB_Add)
        Me.TabAdd.Controls.Add(Me.TextBox4)
        Me.TabAdd.Controls.Add(Me.cmbPort)
        Me.TabAdd.Controls.Add(Me.optModbus_Add)
        Me.TabAdd.Controls.Add(Me.optAfs_Add)
        Me.TabAdd.Controls.Add(Me.Label16)
        Me.TabAdd.Controls.Add(Me.Label14)
        Me.TabAdd.Controls.Add(Me.Label15)
        Me.TabAdd.Location = New System.Drawing.Point(4, 22)
        Me.TabAdd.Name = "TabAdd"
        Me.TabAdd.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAdd.Size = New System.Drawing.Size(452, 226)
        Me.TabAdd.TabIndex = 3
        Me.TabAdd.Text = "TabAdd"
        Me.TabAdd.UseVisualStyleBackColor = True
        '
        'optTCP_Add
        '
        Me.optTCP_Add.AutoSize = True
        Me.optTCP_Add.Location = New System.Drawing.Point(260, 187)
        Me.optTCP_Add.Name = "optTCP_Add"
        Me.optTCP_Add.Size = New System.Drawing.Size(87, 17)
        Me.optTCP_Add.TabIndex = 17
        Me.optTCP_Add.TabStop = True
        Me.optTCP_Add.Text = "TCP Modbus"
        Me.optTCP_Add.UseVisualStyleBackColor = True
        '
        'optBioFloProAB_Add
        '
        Me.optBioFloProAB_Add.AutoSize = True
        Me.optBioFloProAB_Add.Location = New System.Drawing.Point(260, 164)
        Me.optBioFloProAB_Add.Name = "optBioFloProAB_Add"
        Me.optBioFloProAB_Add.Size = New System.Drawing.Size(84, 17)
        Me.optBioFloProAB_Add.TabIndex = 16
        Me.optBioFloProAB_Add.TabStop = True
        Me.optBioFloProAB_Add.Text = "BioFloProAB"
        Me.optBioFloProAB_Add.UseVisualStyleBackColor = True
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(9, 164)
        Me.TextBox4.Multiline = True
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(99, 53)
        Me.TextBox4.TabIndex = 15
        Me.TextBox4.Text = "Please wait while the Comm Port list is populated..."
        Me.TextBox4.Visible = False
        '
        'cmbPort
        '
        Me.cmbPort.Location = New System.Drawing.Point(79, 139)
        Me.cmbPort.Name = "cmbPort"
        Me.cmbPort.Size = New System.Drawing.Size(98, 21)
        Me.cmbPort.Sorted = True
        Me.cmbPort.TabIndex = 14
        Me.cmbPort.Text = "ComboBox1"
        '
        'optModbus_Add
        '
        Me.optModbus_Add.Location = New System.Drawing.Point(260, 141)
        Me.optModbus_Add.Name = "optModbus_Add"
        Me.optModbus_Add.Size = New System.Drawing.Size(79, 19)
        Me.optModbus_Add.TabIndex = 13
        Me.optModbus_Add.Text = "Modbus"
        '
        'optAfs_Add
        '
        Me.optAfs_Add.Location = New System.Drawing.Point(260, 119)
        Me.optAfs_Add.Name = "optAfs_Add"
        Me.optAfs_Add.Size = New System.Drawing.Size(79, 24)
        Me.optAfs_Add.TabIndex = 12
        Me.optAfs_Add.Text = "AFS"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(42, 140)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(34, 18)
        Me.Label16.TabIndex = 11
        Me.Label16.Text = "Port:"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(42, 81)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(244, 46)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "Select the Comm Port that the computer will use to connect to the controller and " & _
            "choose one of the avaliable protocols."
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(6, 3)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(380, 64)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Welcome to the QUAVOVEX OPC Server configuration wizard.  The wizard will step you thr" & _
            "ough adding an QUAVOVEX controller to the OPC server or editing the settings for an e" & _
            "xisting controller. "
        '
        'TabEdit
        '
        Me.TabEdit.Controls.Add(Me.Label12)
        Me.TabEdit.Controls.Add(Me.txtCtrlName)
        Me.TabEdit.Controls.Add(Me.Label13)
        Me.TabEdit.Location = New System.Drawing.Point(4, 22)
        Me.TabEdit.Name = "TabEdit"
        Me.TabEdit.Size = New System.Drawing.Size(452, 226)
        Me.TabEdit.TabIndex = 2
        Me.TabEdit.Text = "TabEdit"
        Me.TabEdit.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(414, 55)
        Me.Label12.TabIndex = 17
        Me.Label12.Text = "Controller Name:  The Wizard automatically generates a controller name based on t" & _
            "he communications protocol and the controller ID number.  You may change the nam" & _
            "e to any other unique name."
        '
        'txtCtrlName
        '
        Me.txtCtrlName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCtrlName.Location = New System.Drawing.Point(169, 108)
        Me.txtCtrlName.Name = "txtCtrlName"
        Me.txtCtrlName.Size = New System.Drawing.Size(124, 20)
        Me.txtCtrlName.TabIndex = 16
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(49, 111)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(92, 18)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "Controller Name:"
        '
        'TabSearch
        '
        Me.TabSearch.Controls.Add(Me.Label6)
        Me.TabSearch.Controls.Add(Me.ProgressBar1)
        Me.TabSearch.Controls.Add(Me.lblStatus)
        Me.TabSearch.Controls.Add(Me.lblFound)
        Me.TabSearch.Controls.Add(Me.lstFound)
        Me.TabSearch.Location = New System.Drawing.Point(4, 22)
        Me.TabSearch.Name = "TabSearch"
        Me.TabSearch.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSearch.Size = New System.Drawing.Size(452, 226)
        Me.TabSearch.TabIndex = 1
        Me.TabSearch.Tag = "TABSEARCH"
        Me.TabSearch.Text = "TabSearch"
        Me.TabSearch.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(0, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(73, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Please wait ..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(52, 34)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(357, 15)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 2
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(107, 18)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(73, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Searching for "
        '
        'lblFound
        '
        Me.lblFound.AutoSize = True
        Me.lblFound.Location = New System.Drawing.Point(6, 66)
        Me.lblFound.Name = "lblFound"
        Me.lblFound.Size = New System.Drawing.Size(43, 13)
        Me.lblFound.TabIndex = 3
        Me.lblFound.Text = "Found: "
        '
        'lstFound
        '
        Me.lstFound.FormattingEnabled = True
        Me.lstFound.Location = New System.Drawing.Point(52, 63)
        Me.lstFound.Name = "lstFound"
        Me.lstFound.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstFound.Size = New System.Drawing.Size(357, 160)
        Me.lstFound.TabIndex = 4
        '
        'TabStatus
        '
        Me.TabStatus.Controls.Add(Me.Label4)
        Me.TabStatus.Controls.Add(Me.txtWait)
        Me.TabStatus.Controls.Add(Me.txtRngHigh)
        Me.TabStatus.Controls.Add(Me.txtRngLow)
        Me.TabStatus.Controls.Add(Me.cmbPorts)
        Me.TabStatus.Controls.Add(Me.Label1)
        Me.TabStatus.Controls.Add(Me.Label5)
        Me.TabStatus.Controls.Add(Me.Label2)
        Me.TabStatus.Controls.Add(Me.optAFS)
        Me.TabStatus.Controls.Add(Me.Label3)
        Me.TabStatus.Controls.Add(Me.optBioFloProAB)
        Me.TabStatus.Controls.Add(Me.optModbus)
        Me.TabStatus.Location = New System.Drawing.Point(4, 22)
        Me.TabStatus.Name = "TabStatus"
        Me.TabStatus.Padding = New System.Windows.Forms.Padding(3)
        Me.TabStatus.Size = New System.Drawing.Size(452, 226)
        Me.TabStatus.TabIndex = 0
        Me.TabStatus.Tag = "TABSTATUS"
        Me.TabStatus.Text = "TabStatus"
        Me.TabStatus.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(398, 57)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Welcome to the QUAVOVEX OPC Server controller search wizard.  The wizard will search f" & _
            "or connected QUAVOVEX controllers."
        '
        'txtWait
        '
        Me.txtWait.Location = New System.Drawing.Point(8, 156)
        Me.txtWait.Multiline = True
        Me.txtWait.Name = "txtWait"
        Me.txtWait.Size = New System.Drawing.Size(95, 48)
        Me.txtWait.TabIndex = 16
        Me.txtWait.Text = "Please wait while the Comm Port list is populated..."
        Me.txtWait.Visible = False
        '
        'txtRngHigh
        '
        Me.txtRngHigh.Location = New System.Drawing.Point(366, 120)
        Me.txtRngHigh.Name = "txtRngHigh"
        Me.txtRngHigh.Size = New System.Drawing.Size(41, 20)
        Me.txtRngHigh.TabIndex = 14
        '
        'txtRngLow
        '
        Me.txtRngLow.Location = New System.Drawing.Point(299, 120)
        Me.txtRngLow.Name = "txtRngLow"
        Me.txtRngLow.Size = New System.Drawing.Size(39, 20)
        Me.txtRngLow.TabIndex = 13
        '
        'cmbPorts
        '
        Me.cmbPorts.FormattingEnabled = True
        Me.cmbPorts.Location = New System.Drawing.Point(13, 103)
        Me.cmbPorts.Name = "cmbPorts"
        Me.cmbPorts.Size = New System.Drawing.Size(90, 21)
        Me.cmbPorts.Sorted = True
        Me.cmbPorts.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 90)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Search on"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(347, 126)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "to"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(142, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "for"
        '
        'optAFS
        '
        Me.optAFS.AutoSize = True
        Me.optAFS.Checked = True
        Me.optAFS.Location = New System.Drawing.Point(166, 110)
        Me.optAFS.Name = "optAFS"
        Me.optAFS.Size = New System.Drawing.Size(97, 17)
        Me.optAFS.TabIndex = 10
        Me.optAFS.TabStop = True
        Me.optAFS.Text = "AFS Controllers"
        Me.optAFS.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(299, 90)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "with ID in Range"
        '
        'optBioFloProAB
        '
        Me.optBioFloProAB.AutoSize = True
        Me.optBioFloProAB.Location = New System.Drawing.Point(166, 160)
        Me.optBioFloProAB.Name = "optBioFloProAB"
        Me.optBioFloProAB.Size = New System.Drawing.Size(84, 17)
        Me.optBioFloProAB.TabIndex = 9
        Me.optBioFloProAB.Text = "BioFloProAB"
        Me.optBioFloProAB.UseVisualStyleBackColor = True
        '
        'optModbus
        '
        Me.optModbus.AutoSize = True
        Me.optModbus.Location = New System.Drawing.Point(166, 133)
        Me.optModbus.Name = "optModbus"
        Me.optModbus.Size = New System.Drawing.Size(115, 17)
        Me.optModbus.TabIndex = 11
        Me.optModbus.Text = "Modbus Controllers"
        Me.optModbus.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabStatus)
        Me.TabControl.Controls.Add(Me.TabSearch)
        Me.TabControl.Controls.Add(Me.TabEdit)
        Me.TabControl.Controls.Add(Me.TabAdd)
        Me.TabControl.Controls.Add(Me.TabID)
        Me.TabControl.Controls.Add(Me.TabName)
        Me.TabControl.Controls.Add(Me.TabIP)
        Me.TabControl.Location = New System.Drawing.Point(2, -4)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(460, 252)
        Me.TabControl.TabIndex = 19
        '
        'TabIP
        '
        Me.TabIP.Controls.Add(Me.Label24)
        Me.TabIP.Controls.Add(Me.txtIP)
        Me.TabIP.Controls.Add(Me.Label23)
        Me.TabIP.Controls.Add(Me.Label22)
        Me.TabIP.Location = New System.Drawing.Point(4, 22)
        Me.TabIP.Name = "TabIP"
        Me.TabIP.Size = New System.Drawing.Size(452, 226)
        Me.TabIP.TabIndex = 6
        Me.TabIP.Text = "Tab IP"
        Me.TabIP.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(38, 98)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(58, 13)
        Me.Label24.TabIndex = 3
        Me.Label24.Text = "Hostname:"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(99, 94)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(190, 20)
        Me.txtIP.TabIndex = 2
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(49, 50)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(311, 13)
        Me.Label23.TabIndex = 1
        Me.Label23.Text = "Enter the  Hostname or IPAddress of the TCP Modbus controller."
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(32, 25)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(149, 16)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Controller Hostname"
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 286)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Controller Search Wizard"
        Me.TabControl2.ResumeLayout(False)
        Me.TabName.ResumeLayout(False)
        Me.TabName.PerformLayout()
        Me.TabID.ResumeLayout(False)
        Me.TabID.PerformLayout()
        Me.TabAdd.ResumeLayout(False)
        Me.TabAdd.PerformLayout()
        Me.TabEdit.ResumeLayout(False)
        Me.TabEdit.PerformLayout()
        Me.TabSearch.ResumeLayout(False)
        Me.TabSearch.PerformLayout()
        Me.TabStatus.ResumeLayout(False)
        Me.TabStatus.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabIP.ResumeLayout(False)
        Me.TabIP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSearch As System.Windows.Forms.Button
	Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents TabName As System.Windows.Forms.TabPage
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtControllerName As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TabID As System.Windows.Forms.TabPage
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TabAdd As System.Windows.Forms.TabPage
    Friend WithEvents optBioFloProAB_Add As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents cmbPort As System.Windows.Forms.ComboBox
    Friend WithEvents optModbus_Add As System.Windows.Forms.RadioButton
    Friend WithEvents optAfs_Add As System.Windows.Forms.RadioButton
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TabEdit As System.Windows.Forms.TabPage
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtCtrlName As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TabSearch As System.Windows.Forms.TabPage
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblFound As System.Windows.Forms.Label
    Friend WithEvents lstFound As System.Windows.Forms.ListBox
    Friend WithEvents TabStatus As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtWait As System.Windows.Forms.TextBox
    Friend WithEvents txtRngHigh As System.Windows.Forms.TextBox
    Friend WithEvents txtRngLow As System.Windows.Forms.TextBox
    Friend WithEvents cmbPorts As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents optAFS As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents optBioFloProAB As System.Windows.Forms.RadioButton
    Friend WithEvents optModbus As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents optTCP_Add As System.Windows.Forms.RadioButton
    Friend WithEvents TabIP As System.Windows.Forms.TabPage
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
#End Region
End Class
