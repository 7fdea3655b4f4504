<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CopyChangedFilesMainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CopyChangedFilesMainForm))
        Me.ButtonLocateFrom = New System.Windows.Forms.Button()
        Me.TextBoxFrom = New System.Windows.Forms.TextBox()
        Me.TextBoxTo = New System.Windows.Forms.TextBox()
        Me.LabelFrom = New System.Windows.Forms.Label()
        Me.LabelTo = New System.Windows.Forms.Label()
        Me.ButtonLoateTo = New System.Windows.Forms.Button()
        Me.ButtonCopyChanges = New System.Windows.Forms.Button()
        Me.DateTimePickerChangedAfterDate = New System.Windows.Forms.DateTimePicker()
        Me.ProgressBarCopyProgress = New System.Windows.Forms.ProgressBar()
        Me.LabelFilesCount = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.LabelFileTypes = New System.Windows.Forms.Label()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AutoSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckBoxAppendDate = New System.Windows.Forms.CheckBox()
        Me.LabelToDirExample = New System.Windows.Forms.Label()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.CheckBoxOverWriteDestination = New System.Windows.Forms.CheckBox()
        Me.ListBoxLog = New System.Windows.Forms.ListBox()
        Me.TextBoxFileTypes = New System.Windows.Forms.TextBox()
        Me.TextBoxExcludedFiles = New System.Windows.Forms.TextBox()
        Me.LabelExcludeFiles = New System.Windows.Forms.Label()
        Me.CheckBoxAppendTime = New System.Windows.Forms.CheckBox()
        Me.CheckBoxScanBeforeCopy = New System.Windows.Forms.CheckBox()
        Me.CheckBox_UpdateAfterRun = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SaveTime = New System.Windows.Forms.CheckBox()
        Me.RadioButton_AppendToDir = New System.Windows.Forms.RadioButton()
        Me.RadioButton_AppendToFilename = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton_AppendToZIP = New System.Windows.Forms.RadioButton()
        Me.OpenDestinationFolder_Button = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadioButton_CompareDateTimeSize = New System.Windows.Forms.RadioButton()
        Me.RadioButton_CompareBinary = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TextBox_SkipIfFileIsLargerThan = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RadioButton_SkipFile = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAppendNumberToDestination = New System.Windows.Forms.RadioButton()
        Me.RadioButtonOverWriteDestination = New System.Windows.Forms.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CheckBox_TestRun = New System.Windows.Forms.CheckBox()
        Me.Label_FilesCopied = New System.Windows.Forms.Label()
        Me.MainTabControl = New System.Windows.Forms.TabControl()
        Me.Main_TabPage = New System.Windows.Forms.TabPage()
        Me.Log_TabPage = New System.Windows.Forms.TabPage()
        Me.Button_OpenLogFile = New System.Windows.Forms.Button()
        Me.CheckBox_SaveLogFile = New System.Windows.Forms.CheckBox()
        Me.ButtonCopyChanges_Logpage = New System.Windows.Forms.Button()
        Me.CommandLineTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.MainTabControl.SuspendLayout()
        Me.Main_TabPage.SuspendLayout()
        Me.Log_TabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonLocateFrom
        '
        resources.ApplyResources(Me.ButtonLocateFrom, "ButtonLocateFrom")
        Me.ButtonLocateFrom.Name = "ButtonLocateFrom"
        Me.ButtonLocateFrom.UseVisualStyleBackColor = True
        '
        'TextBoxFrom
        '
        resources.ApplyResources(Me.TextBoxFrom, "TextBoxFrom")
        Me.TextBoxFrom.Name = "TextBoxFrom"
        '
        'TextBoxTo
        '
        resources.ApplyResources(Me.TextBoxTo, "TextBoxTo")
        Me.TextBoxTo.Name = "TextBoxTo"
        '
        'LabelFrom
        '
        resources.ApplyResources(Me.LabelFrom, "LabelFrom")
        Me.LabelFrom.Name = "LabelFrom"
        '
        'LabelTo
        '
        resources.ApplyResources(Me.LabelTo, "LabelTo")
        Me.LabelTo.Name = "LabelTo"
        '
        'ButtonLoateTo
        '
        resources.ApplyResources(Me.ButtonLoateTo, "ButtonLoateTo")
        Me.ButtonLoateTo.Name = "ButtonLoateTo"
        Me.ButtonLoateTo.UseVisualStyleBackColor = True
        '
        'ButtonCopyChanges
        '
        resources.ApplyResources(Me.ButtonCopyChanges, "ButtonCopyChanges")
        Me.ButtonCopyChanges.Name = "ButtonCopyChanges"
        Me.ButtonCopyChanges.UseVisualStyleBackColor = True
        '
        'DateTimePickerChangedAfterDate
        '
        resources.ApplyResources(Me.DateTimePickerChangedAfterDate, "DateTimePickerChangedAfterDate")
        Me.DateTimePickerChangedAfterDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePickerChangedAfterDate.Name = "DateTimePickerChangedAfterDate"
        '
        'ProgressBarCopyProgress
        '
        resources.ApplyResources(Me.ProgressBarCopyProgress, "ProgressBarCopyProgress")
        Me.ProgressBarCopyProgress.Name = "ProgressBarCopyProgress"
        '
        'LabelFilesCount
        '
        resources.ApplyResources(Me.LabelFilesCount, "LabelFilesCount")
        Me.LabelFilesCount.Name = "LabelFilesCount"
        '
        'LabelFileTypes
        '
        resources.ApplyResources(Me.LabelFileTypes, "LabelFileTypes")
        Me.LabelFileTypes.Name = "LabelFileTypes"
        '
        'LabelStatus
        '
        resources.ApplyResources(Me.LabelStatus, "LabelStatus")
        Me.LabelStatus.Name = "LabelStatus"
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        resources.ApplyResources(Me.MenuStrip, "MenuStrip")
        Me.MenuStrip.Name = "MenuStrip"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.toolStripSeparator, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripSeparator1, Me.AutoSaveToolStripMenuItem, Me.toolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        resources.ApplyResources(Me.FileToolStripMenuItem, "FileToolStripMenuItem")
        '
        'NewToolStripMenuItem
        '
        resources.ApplyResources(Me.NewToolStripMenuItem, "NewToolStripMenuItem")
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        '
        'OpenToolStripMenuItem
        '
        resources.ApplyResources(Me.OpenToolStripMenuItem, "OpenToolStripMenuItem")
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        resources.ApplyResources(Me.toolStripSeparator, "toolStripSeparator")
        '
        'SaveToolStripMenuItem
        '
        resources.ApplyResources(Me.SaveToolStripMenuItem, "SaveToolStripMenuItem")
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        resources.ApplyResources(Me.SaveAsToolStripMenuItem, "SaveAsToolStripMenuItem")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'AutoSaveToolStripMenuItem
        '
        Me.AutoSaveToolStripMenuItem.Name = "AutoSaveToolStripMenuItem"
        resources.ApplyResources(Me.AutoSaveToolStripMenuItem, "AutoSaveToolStripMenuItem")
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        resources.ApplyResources(Me.toolStripSeparator2, "toolStripSeparator2")
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        resources.ApplyResources(Me.ExitToolStripMenuItem, "ExitToolStripMenuItem")
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        resources.ApplyResources(Me.HelpToolStripMenuItem, "HelpToolStripMenuItem")
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        resources.ApplyResources(Me.AboutToolStripMenuItem, "AboutToolStripMenuItem")
        '
        'CheckBoxAppendDate
        '
        resources.ApplyResources(Me.CheckBoxAppendDate, "CheckBoxAppendDate")
        Me.CheckBoxAppendDate.Name = "CheckBoxAppendDate"
        Me.CheckBoxAppendDate.UseVisualStyleBackColor = True
        '
        'LabelToDirExample
        '
        resources.ApplyResources(Me.LabelToDirExample, "LabelToDirExample")
        Me.LabelToDirExample.Name = "LabelToDirExample"
        '
        'CheckBoxOverWriteDestination
        '
        resources.ApplyResources(Me.CheckBoxOverWriteDestination, "CheckBoxOverWriteDestination")
        Me.CheckBoxOverWriteDestination.Name = "CheckBoxOverWriteDestination"
        Me.CheckBoxOverWriteDestination.UseVisualStyleBackColor = True
        '
        'ListBoxLog
        '
        resources.ApplyResources(Me.ListBoxLog, "ListBoxLog")
        Me.ListBoxLog.FormattingEnabled = True
        Me.ListBoxLog.Name = "ListBoxLog"
        '
        'TextBoxFileTypes
        '
        resources.ApplyResources(Me.TextBoxFileTypes, "TextBoxFileTypes")
        Me.TextBoxFileTypes.Name = "TextBoxFileTypes"
        '
        'TextBoxExcludedFiles
        '
        resources.ApplyResources(Me.TextBoxExcludedFiles, "TextBoxExcludedFiles")
        Me.TextBoxExcludedFiles.Name = "TextBoxExcludedFiles"
        '
        'LabelExcludeFiles
        '
        resources.ApplyResources(Me.LabelExcludeFiles, "LabelExcludeFiles")
        Me.LabelExcludeFiles.Name = "LabelExcludeFiles"
        '
        'CheckBoxAppendTime
        '
        resources.ApplyResources(Me.CheckBoxAppendTime, "CheckBoxAppendTime")
        Me.CheckBoxAppendTime.Name = "CheckBoxAppendTime"
        Me.CheckBoxAppendTime.UseVisualStyleBackColor = True
        '
        'CheckBoxScanBeforeCopy
        '
        resources.ApplyResources(Me.CheckBoxScanBeforeCopy, "CheckBoxScanBeforeCopy")
        Me.CheckBoxScanBeforeCopy.Name = "CheckBoxScanBeforeCopy"
        Me.CheckBoxScanBeforeCopy.UseVisualStyleBackColor = True
        '
        'CheckBox_UpdateAfterRun
        '
        resources.ApplyResources(Me.CheckBox_UpdateAfterRun, "CheckBox_UpdateAfterRun")
        Me.CheckBox_UpdateAfterRun.Name = "CheckBox_UpdateAfterRun"
        Me.CheckBox_UpdateAfterRun.UseVisualStyleBackColor = True
        '
        'CheckBox_SaveTime
        '
        resources.ApplyResources(Me.CheckBox_SaveTime, "CheckBox_SaveTime")
        Me.CheckBox_SaveTime.Name = "CheckBox_SaveTime"
        Me.CheckBox_SaveTime.UseVisualStyleBackColor = True
        '
        'RadioButton_AppendToDir
        '
        resources.ApplyResources(Me.RadioButton_AppendToDir, "RadioButton_AppendToDir")
        Me.RadioButton_AppendToDir.Checked = True
        Me.RadioButton_AppendToDir.Name = "RadioButton_AppendToDir"
        Me.RadioButton_AppendToDir.TabStop = True
        Me.RadioButton_AppendToDir.UseVisualStyleBackColor = True
        '
        'RadioButton_AppendToFilename
        '
        resources.ApplyResources(Me.RadioButton_AppendToFilename, "RadioButton_AppendToFilename")
        Me.RadioButton_AppendToFilename.Name = "RadioButton_AppendToFilename"
        Me.RadioButton_AppendToFilename.TabStop = True
        Me.RadioButton_AppendToFilename.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.RadioButton_AppendToZIP)
        Me.GroupBox1.Controls.Add(Me.OpenDestinationFolder_Button)
        Me.GroupBox1.Controls.Add(Me.LabelFilesCount)
        Me.GroupBox1.Controls.Add(Me.ButtonLocateFrom)
        Me.GroupBox1.Controls.Add(Me.TextBoxFrom)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.TextBoxTo)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.LabelFrom)
        Me.GroupBox1.Controls.Add(Me.RadioButton_AppendToFilename)
        Me.GroupBox1.Controls.Add(Me.LabelTo)
        Me.GroupBox1.Controls.Add(Me.RadioButton_AppendToDir)
        Me.GroupBox1.Controls.Add(Me.ButtonLoateTo)
        Me.GroupBox1.Controls.Add(Me.CheckBoxAppendDate)
        Me.GroupBox1.Controls.Add(Me.LabelToDirExample)
        Me.GroupBox1.Controls.Add(Me.CheckBoxAppendTime)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'RadioButton_AppendToZIP
        '
        resources.ApplyResources(Me.RadioButton_AppendToZIP, "RadioButton_AppendToZIP")
        Me.RadioButton_AppendToZIP.Name = "RadioButton_AppendToZIP"
        Me.RadioButton_AppendToZIP.TabStop = True
        Me.RadioButton_AppendToZIP.UseVisualStyleBackColor = True
        '
        'OpenDestinationFolder_Button
        '
        resources.ApplyResources(Me.OpenDestinationFolder_Button, "OpenDestinationFolder_Button")
        Me.OpenDestinationFolder_Button.Name = "OpenDestinationFolder_Button"
        Me.OpenDestinationFolder_Button.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.RadioButton_CompareDateTimeSize)
        Me.GroupBox2.Controls.Add(Me.RadioButton_CompareBinary)
        Me.GroupBox2.Controls.Add(Me.DateTimePickerChangedAfterDate)
        Me.GroupBox2.Controls.Add(Me.CheckBox_UpdateAfterRun)
        Me.GroupBox2.Controls.Add(Me.CheckBox_SaveTime)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'RadioButton_CompareDateTimeSize
        '
        resources.ApplyResources(Me.RadioButton_CompareDateTimeSize, "RadioButton_CompareDateTimeSize")
        Me.RadioButton_CompareDateTimeSize.Name = "RadioButton_CompareDateTimeSize"
        Me.RadioButton_CompareDateTimeSize.TabStop = True
        Me.RadioButton_CompareDateTimeSize.UseVisualStyleBackColor = True
        '
        'RadioButton_CompareBinary
        '
        resources.ApplyResources(Me.RadioButton_CompareBinary, "RadioButton_CompareBinary")
        Me.RadioButton_CompareBinary.Name = "RadioButton_CompareBinary"
        Me.RadioButton_CompareBinary.TabStop = True
        Me.RadioButton_CompareBinary.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.TextBox_SkipIfFileIsLargerThan)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.RadioButton_SkipFile)
        Me.GroupBox3.Controls.Add(Me.RadioButtonAppendNumberToDestination)
        Me.GroupBox3.Controls.Add(Me.RadioButtonOverWriteDestination)
        Me.GroupBox3.Controls.Add(Me.LabelFileTypes)
        Me.GroupBox3.Controls.Add(Me.TextBoxFileTypes)
        Me.GroupBox3.Controls.Add(Me.LabelExcludeFiles)
        Me.GroupBox3.Controls.Add(Me.TextBoxExcludedFiles)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'TextBox_SkipIfFileIsLargerThan
        '
        resources.ApplyResources(Me.TextBox_SkipIfFileIsLargerThan, "TextBox_SkipIfFileIsLargerThan")
        Me.TextBox_SkipIfFileIsLargerThan.Name = "TextBox_SkipIfFileIsLargerThan"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'RadioButton_SkipFile
        '
        resources.ApplyResources(Me.RadioButton_SkipFile, "RadioButton_SkipFile")
        Me.RadioButton_SkipFile.Name = "RadioButton_SkipFile"
        Me.RadioButton_SkipFile.UseVisualStyleBackColor = True
        '
        'RadioButtonAppendNumberToDestination
        '
        resources.ApplyResources(Me.RadioButtonAppendNumberToDestination, "RadioButtonAppendNumberToDestination")
        Me.RadioButtonAppendNumberToDestination.Name = "RadioButtonAppendNumberToDestination"
        Me.RadioButtonAppendNumberToDestination.UseVisualStyleBackColor = True
        '
        'RadioButtonOverWriteDestination
        '
        resources.ApplyResources(Me.RadioButtonOverWriteDestination, "RadioButtonOverWriteDestination")
        Me.RadioButtonOverWriteDestination.Checked = True
        Me.RadioButtonOverWriteDestination.Name = "RadioButtonOverWriteDestination"
        Me.RadioButtonOverWriteDestination.TabStop = True
        Me.RadioButtonOverWriteDestination.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CheckBox_TestRun)
        Me.GroupBox4.Controls.Add(Me.Label_FilesCopied)
        Me.GroupBox4.Controls.Add(Me.ButtonCopyChanges)
        Me.GroupBox4.Controls.Add(Me.ProgressBarCopyProgress)
        Me.GroupBox4.Controls.Add(Me.CheckBoxOverWriteDestination)
        Me.GroupBox4.Controls.Add(Me.LabelStatus)
        Me.GroupBox4.Controls.Add(Me.CheckBoxScanBeforeCopy)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'CheckBox_TestRun
        '
        resources.ApplyResources(Me.CheckBox_TestRun, "CheckBox_TestRun")
        Me.CheckBox_TestRun.Name = "CheckBox_TestRun"
        Me.CheckBox_TestRun.UseVisualStyleBackColor = True
        '
        'Label_FilesCopied
        '
        resources.ApplyResources(Me.Label_FilesCopied, "Label_FilesCopied")
        Me.Label_FilesCopied.Name = "Label_FilesCopied"
        '
        'MainTabControl
        '
        Me.MainTabControl.Controls.Add(Me.Main_TabPage)
        Me.MainTabControl.Controls.Add(Me.Log_TabPage)
        resources.ApplyResources(Me.MainTabControl, "MainTabControl")
        Me.MainTabControl.Name = "MainTabControl"
        Me.MainTabControl.SelectedIndex = 0
        '
        'Main_TabPage
        '
        Me.Main_TabPage.BackColor = System.Drawing.SystemColors.Control
        Me.Main_TabPage.Controls.Add(Me.GroupBox4)
        Me.Main_TabPage.Controls.Add(Me.GroupBox1)
        Me.Main_TabPage.Controls.Add(Me.GroupBox2)
        Me.Main_TabPage.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.Main_TabPage, "Main_TabPage")
        Me.Main_TabPage.Name = "Main_TabPage"
        '
        'Log_TabPage
        '
        Me.Log_TabPage.BackColor = System.Drawing.SystemColors.Control
        Me.Log_TabPage.Controls.Add(Me.Button_OpenLogFile)
        Me.Log_TabPage.Controls.Add(Me.CheckBox_SaveLogFile)
        Me.Log_TabPage.Controls.Add(Me.ButtonCopyChanges_Logpage)
        Me.Log_TabPage.Controls.Add(Me.ListBoxLog)
        resources.ApplyResources(Me.Log_TabPage, "Log_TabPage")
        Me.Log_TabPage.Name = "Log_TabPage"
        '
        'Button_OpenLogFile
        '
        resources.ApplyResources(Me.Button_OpenLogFile, "Button_OpenLogFile")
        Me.Button_OpenLogFile.Name = "Button_OpenLogFile"
        Me.Button_OpenLogFile.UseVisualStyleBackColor = True
        '
        'CheckBox_SaveLogFile
        '
        resources.ApplyResources(Me.CheckBox_SaveLogFile, "CheckBox_SaveLogFile")
        Me.CheckBox_SaveLogFile.Name = "CheckBox_SaveLogFile"
        Me.CheckBox_SaveLogFile.UseVisualStyleBackColor = True
        '
        'ButtonCopyChanges_Logpage
        '
        resources.ApplyResources(Me.ButtonCopyChanges_Logpage, "ButtonCopyChanges_Logpage")
        Me.ButtonCopyChanges_Logpage.Name = "ButtonCopyChanges_Logpage"
        Me.ButtonCopyChanges_Logpage.UseVisualStyleBackColor = True
        '
        'CopyChangedFilesMainForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainTabControl)
        Me.Controls.Add(Me.MenuStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MainMenuStrip = Me.MenuStrip
        Me.MaximizeBox = False
        Me.Name = "CopyChangedFilesMainForm"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.MainTabControl.ResumeLayout(False)
        Me.Main_TabPage.ResumeLayout(False)
        Me.Log_TabPage.ResumeLayout(False)
        Me.Log_TabPage.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonLocateFrom As System.Windows.Forms.Button
    Friend WithEvents TextBoxFrom As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxTo As System.Windows.Forms.TextBox
    Friend WithEvents LabelFrom As System.Windows.Forms.Label
    Friend WithEvents LabelTo As System.Windows.Forms.Label
    Friend WithEvents ButtonLoateTo As System.Windows.Forms.Button
    Friend WithEvents ButtonCopyChanges As System.Windows.Forms.Button
    Friend WithEvents DateTimePickerChangedAfterDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents ProgressBarCopyProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LabelFileTypes As System.Windows.Forms.Label
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckBoxAppendDate As System.Windows.Forms.CheckBox
    Friend WithEvents LabelToDirExample As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CheckBoxOverWriteDestination As System.Windows.Forms.CheckBox
    Friend WithEvents ListBoxLog As System.Windows.Forms.ListBox
    Friend WithEvents TextBoxFileTypes As System.Windows.Forms.TextBox
    Public WithEvents LabelFilesCount As System.Windows.Forms.Label
    Friend WithEvents TextBoxExcludedFiles As System.Windows.Forms.TextBox
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LabelExcludeFiles As System.Windows.Forms.Label
    Friend WithEvents CheckBoxAppendTime As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxScanBeforeCopy As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_UpdateAfterRun As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_SaveTime As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton_AppendToDir As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_AppendToFilename As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_CompareDateTimeSize As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_CompareBinary As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents OpenDestinationFolder_Button As System.Windows.Forms.Button
    Friend WithEvents MainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents Main_TabPage As System.Windows.Forms.TabPage
    Friend WithEvents Log_TabPage As System.Windows.Forms.TabPage
    Friend WithEvents ButtonCopyChanges_Logpage As System.Windows.Forms.Button
    Friend WithEvents RadioButtonAppendNumberToDestination As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonOverWriteDestination As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_SkipFile As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label_FilesCopied As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox_SkipIfFileIsLargerThan As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton_AppendToZIP As System.Windows.Forms.RadioButton
    Friend WithEvents Button_OpenLogFile As System.Windows.Forms.Button
    Friend WithEvents CheckBox_SaveLogFile As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_TestRun As System.Windows.Forms.CheckBox
    Friend WithEvents CommandLineTimer As System.Windows.Forms.Timer
    Friend WithEvents AutoSaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
