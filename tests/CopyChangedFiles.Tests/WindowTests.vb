''' <summary>
''' The window's jobs, each through the program started as a user starts it.
''' </summary>
Public Module WindowTests
    Private Const MainForm As String = "CopyChangedFilesMainForm"

    ''' <summary>
    ''' Waits until a message box with this caption exists, then reads its text a second time for
    ''' the result. A caption that never appears stops at WaitUntil with the caption quoted in the
    ''' description.
    ''' </summary>
    Public Function AwaitMessage(ByVal app As AppDriver, ByVal strCaption As String) As String
        WaitUntil(Function() app.Message(strCaption) IsNot Nothing, "the message box """ & strCaption & """")
        Return app.Message(strCaption)
    End Function

    ''' <summary>
    ''' The property is compared as text with exact equality, so booleans are expected as "True" or
    ''' "False". The description reads, for example, "LabelFilesCount.Text = File(s) to scan: 3".
    ''' </summary>
    Public Sub WaitFor(ByVal app As AppDriver, ByVal strPath As String, ByVal strProperty As String, ByVal strExpected As String)
        WaitUntil(Function() app.Read(strPath, strProperty) = strExpected, strPath & "." & strProperty & " = " & strExpected)
    End Sub

    ''' <summary>
    ''' The dialog must be shown before AnswerDialog is called, or there would be nothing to answer.
    ''' </summary>
    Private Sub AnswerDialog(ByVal app As AppDriver, ByVal strDialog As String, ByVal strValue As String)
        WaitUntil(Function() app.DialogShown(strDialog), strDialog)
        app.AnswerDialog(strDialog, strValue)
    End Sub

    ''' <summary>
    ''' The window is shown before its Load ends; the Load's last step starts the scan, which
    ''' writes the count label.
    ''' </summary>
    Private Sub WaitForLoad(ByVal app As AppDriver)
        ' Shown alone can be true while the Load still runs, so a non-empty count label is the
        ' sign that the Load has finished.
        WaitUntil(Function() app.Shown(MainForm) AndAlso app.Read("LabelFilesCount", "Text") <> String.Empty, "the main window")
    End Sub

    ''' <summary>
    ''' strLastSavePlace goes to Launch as given, whether Nothing, an empty string or a path. The
    ''' driver is returned only after WaitForLoad.
    ''' </summary>
    Private Function LaunchShown(Optional ByVal strLastSavePlace As String = Nothing) As AppDriver
        Dim app As AppDriver = Launch(strLastSavePlace)
        WaitForLoad(app)
        Return app
    End Function

    ''' <summary>
    ''' The window with no update question; the registry names the given settings file.
    ''' </summary>
    Public Function LaunchWithSettings(ByVal strSettingsFile As String) As AppDriver
        ' Writing CheckForUpdates=False before the start keeps the update question from blocking
        ' the Load. StartsWithTheWindow omits this file, and that question appears.
        File.WriteAllText(Path.Combine(ExeDir, "updatesettings.csf"), "CheckForUpdates=False")
        Return LaunchShown(strSettingsFile)
    End Function

    Public Sub ExitProgram(ByVal app As AppDriver)
        ' No Save settings box is answered here, so this suits only windows without unsaved
        ' changes or with AutoSave on.
        app.Click("ExitToolStripMenuItem")
        WaitUntil(Function() app.Ended(), "the program to end")
    End Sub

    ''' <summary>
    ''' Exit with changed settings, answering Yes to saving them.
    ''' </summary>
    Public Sub ExitSaving(ByVal app As AppDriver)
        app.Click("ExitToolStripMenuItem")
        AwaitMessage(app, "Save settings")
        app.Answer("Save settings", "Yes")
        WaitUntil(Function() app.Ended(), "the program to end")
    End Sub

    Public Sub StartsWithTheWindow()
        ' WriteFile's result is a file path, so strFrom is the folder that holds a.txt.
        Dim strFrom As String = Path.GetDirectoryName(WriteFile("src/a.txt", "a"))
        ' The settings are Name=Value lines separated by vbLf, which the window reads on its first
        ' start.
        File.WriteAllText(Path.Combine(ExeDir, "lastsettings.csf"), "TextBoxFrom=" & strFrom & vbLf & "TextBoxFileTypes=*.txt" & vbLf & "CheckBoxAppendTime=True" & vbLf)

        ' Launch is used instead of LaunchShown because the update question comes before the Load
        ' can finish, so WaitForLoad is only called once it is answered.
        Dim app As AppDriver = Launch("")
        Equal("Do you want Copy Changed Files to check for updates when it starts?", AwaitMessage(app, "Check for updates"), "the first start's question")
        app.Answer("Check for updates", "No")
        WaitForLoad(app)
        Equal("Title: Copy Changed Files Vers. " & Version() & " - Settings: lastsettings.csf.", app.Read(MainForm, "Text"), "title")
        Equal(strFrom, app.Read("TextBoxFrom", "Text"), "From")
        Equal("*.txt", app.Read("TextBoxFileTypes", "Text"), "file types")
        Equal("True", app.Read("CheckBoxAppendTime", "Checked"), "append time")
        ' Answering No is kept as CheckForUpdates=False beside the exe, and Trim drops any
        ' trailing line break.
        Equal("CheckForUpdates=False", File.ReadAllText(Path.Combine(ExeDir, "updatesettings.csf")).Trim(), "the kept answer")
        ExitProgram(app)

        ' LaunchShown waits for the full Load, so a question that was going to appear would
        ' already be shown when Message is checked.
        app = LaunchShown("")
        Check(app.Message("Check for updates") Is Nothing, "the second start asks about updates again")
        ExitProgram(app)
    End Sub

    Public Sub FoldersAndFileTypesSetTheCount()
        WriteFile("src/a.txt", "a")
        WriteFile("src/b.doc", "b")
        ' Two GetDirectoryName calls turn src/sub/c.txt into src. That folder then holds a.txt,
        ' b.doc and sub/c.txt, three files when subfolders are counted.
        Dim strFrom As String = Path.GetDirectoryName(Path.GetDirectoryName(WriteFile("src/sub/c.txt", "c")))
        Dim app As AppDriver = LaunchWithSettings(Path.Combine(Work, "job.csf"))

        app.Click("ButtonLocateFrom")
        AnswerDialog(app, "FolderBrowserDialog", strFrom)
        WaitFor(app, "TextBoxFrom", "Text", strFrom)
        WaitFor(app, "LabelFilesCount", "Text", "File(s) to scan: 3")
        Equal("True", app.Read("ButtonCopyChanges", "Enabled"), "Copy changes enabled")
        Equal("True", app.Read("ButtonCopyChanges_Logpage", "Enabled"), "Copy changes on the Log tab enabled")

        app.SetValue("TextBoxFileTypes", "Text", "*.txt")
        ' "*.txt" matches a.txt and sub/c.txt, giving 2. "*.doc;*.txt" then adds b.doc back,
        ' giving 3, so the types are separated by semicolons.
        WaitFor(app, "LabelFilesCount", "Text", "File(s) to scan: 2")
        app.SetValue("TextBoxFileTypes", "Text", "*.doc;*.txt")
        WaitFor(app, "LabelFilesCount", "Text", "File(s) to scan: 3")

        ' A source folder that does not exist turns off both Copy changes buttons.
        app.SetValue("TextBoxFrom", "Text", Path.Combine(strFrom, "missing"))
        WaitFor(app, "ButtonCopyChanges", "Enabled", "False")
        Equal("False", app.Read("ButtonCopyChanges_Logpage", "Enabled"), "Copy changes on the Log tab without a source folder")

        app.Click("ButtonLoateTo")
        AnswerDialog(app, "FolderBrowserDialog", Work)
        WaitFor(app, "TextBoxTo", "Text", Work)

        ' Changing the folders and file types leaves unsaved settings, so the exit goes through
        ' the Save settings box.
        ExitSaving(app)
    End Sub

    Public Sub SettingsFilesAreKept()
        Dim strFrom As String = Path.GetDirectoryName(WriteFile("src/a.txt", "a"))
        Dim strJob As String = Path.Combine(Work, "job.csf")
        Dim app As AppDriver = LaunchWithSettings("")
        app.SetValue("TextBoxFrom", "Text", strFrom)
        app.SetValue("TextBoxTo", "Text", Work)
        app.SetValue("CheckBoxAppendTime", "Checked", True)

        app.Click("SaveAsToolStripMenuItem")
        AnswerDialog(app, "SaveFileDialog", strJob)
        ' The title names job.csf only after Save As, so waiting on it comes before the file is
        ' read.
        WaitFor(app, MainForm, "Text", "Title: Copy Changed Files Vers. " & Version() & " - Settings: job.csf.")
        Dim strSaved As String = File.ReadAllText(strJob)
        Check(strSaved.Contains("TextBoxFrom=" & strFrom & vbLf) AndAlso strSaved.Contains("CheckBoxAppendTime=True"), "Save As wrote: " & strSaved)

        ' New empties From and sets the file types back to "*.*".
        app.Click("NewToolStripMenuItem")
        WaitFor(app, "TextBoxFrom", "Text", "")
        Equal("*.*", app.Read("TextBoxFileTypes", "Text"), "file types after New")
        app.Click("OpenToolStripMenuItem")
        AnswerDialog(app, "OpenFileDialog", strJob)
        WaitFor(app, "TextBoxFrom", "Text", strFrom)
        Equal(Work, app.Read("TextBoxTo", "Text"), "To after Open")
        Equal("True", app.Read("CheckBoxAppendTime", "Checked"), "append time after Open")

        ' Unsaved changes: No keeps the window open.
        app.SetValue("TextBoxFileTypes", "Text", "*.txt")
        app.Click("ExitToolStripMenuItem")
        AwaitMessage(app, "Save settings")
        app.Answer("Save settings", "No")
        ' This is checked right after answering, with no wait, so No must leave the window open at
        ' once.
        Check(app.Shown(MainForm) AndAlso Not app.Ended(), "No closed the window")
        app.Click("SaveToolStripMenuItem")
        ' Save writes to the file last opened without a dialog; the file is polled because the
        ' write can land after the click.
        WaitUntil(Function() File.ReadAllText(strJob).Contains("TextBoxFileTypes=*.txt"), "Save to write the file types")

        app.Click("AutoSaveToolStripMenuItem")
        ' The menu item's Image becoming a Bitmap is the visible sign that AutoSave is on.
        WaitFor(app, "AutoSaveToolStripMenuItem", "Image", "System.Drawing.Bitmap")
        app.SetValue("TextBoxTo", "Text", strFrom)
        ' With AutoSave on, exit saves without asking, so the new To and AutoSave=True are in
        ' job.csf afterwards.
        ExitProgram(app)
        strSaved = File.ReadAllText(strJob)
        Check(strSaved.Contains("TextBoxTo=" & strFrom & vbLf) AndAlso strSaved.Contains("AutoSave=True"), "AutoSave wrote: " & strSaved)
        Equal(strSaved, File.ReadAllText(Path.Combine(ExeDir, "copychangedfiles_lastsettings.cfs")), "the copy beside the exe")

        ' With no argument, the registry still names job.csf, and the window reopens it with the
        ' To saved at exit.
        app = LaunchShown()
        Equal(strJob, app.GetRegistry("lastsaveplace"), "lastsaveplace")
        Equal("Title: Copy Changed Files Vers. " & Version() & " - Settings: job.csf.", app.Read(MainForm, "Text"), "title on the next start")
        Equal(strFrom, app.Read("TextBoxTo", "Text"), "To on the next start")
        ExitProgram(app)
    End Sub

    Public Sub AboutShowsNameAndVersion()
        Dim app As AppDriver = LaunchWithSettings("")
        app.Click("AboutToolStripMenuItem")
        ' The About box is addressed as AboutBox1 followed by the control name, and the wait also
        ' covers the box opening.
        WaitFor(app, "AboutBox1.LabelProductName", "Text", "Copy Changed Files")
        Equal("Version " & Version(), app.Read("AboutBox1.LabelVersion", "Text"), "version")
        app.Answer("AboutBox1", "OK")
        Check(Not app.Shown("AboutBox1"), "OK left the About box open")
        ExitProgram(app)
    End Sub

    ''' <summary>
    ''' Two processes, as the check compares process names; xdotool answers the second's box.
    ''' </summary>
    Public Sub SecondInstanceCloses()
        ' Turning off the update question and emptying lastsaveplace lets the first start reach
        ' its Load check without any box.
        File.WriteAllText(Path.Combine(ExeDir, "updatesettings.csf"), "CheckForUpdates=False")
        InDomain(Function(d) As Object
                     d.SetRegistry("lastsaveplace", "")
                     Return Nothing
                 End Function)
        Dim first As Process = StartExe()
        Dim second As Process = Nothing
        Try
            ' The window shows before its Load ends; the count label, a window of its own here, is
            ' written only after the Load's check.
            XWindow("^New settings detected")
            second = StartExe()
            Dim strBox As String = XWindow("^Check Update$")
            Check(Not second.HasExited, "the second start closed without its message")
            ' Return is sent to the second start's box, after which it has up to 20000 ms to exit
            ' while the first stays open.
            Xdotool("windowfocus --sync " & strBox & " key Return")
            second.WaitForExit(20000)
            Check(second.HasExited, "the second start is still running")
            Check(Not first.HasExited, "the first start ended")
        Finally
            ' Any exception from Kill or WaitForExit is dropped so the loop still reaches the
            ' other process, for example the NullReferenceException when second is still Nothing.
            For Each p As Process In {first, second}
                Try
                    p.Kill()
                    p.WaitForExit()
                Catch ex As Exception
                End Try
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Holds the lines the update site writes on both streams; the handlers run on other threads,
    ''' so appends are done under SyncLock.
    ''' </summary>
    Private ReadOnly siteOutput As Text.StringBuilder = New Text.StringBuilder()

    ''' <summary>
    ''' The update site's stand-in, serving version.txt with this text, once it listens; it
    ''' reports each file served on standard error.
    ''' </summary>
    Private Function StartUpdateSite(ByVal strVersion As String) As Process
        ' The script path and the version text are each quoted, so a version with spaces stays a
        ' single argument.
        Dim info As ProcessStartInfo = New ProcessStartInfo("sh", """" & Path.Combine(ExeDir, "update-site.sh") & """ """ & strVersion & """")
        ' Redirecting standard output and error requires UseShellExecute to be False.
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        siteOutput.Clear()
        Dim site As Process = Process.Start(info)
        ' One handler serves both streams; e.Data is Nothing at the end of a stream, which adds an
        ' empty line.
        Dim keep As DataReceivedEventHandler = Sub(sender, e)
                                                   SyncLock siteOutput
                                                       siteOutput.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        AddHandler site.OutputDataReceived, keep
        AddHandler site.ErrorDataReceived, keep
        ' The handlers are attached before reading starts so no early line, such as ACCEPT, is
        ' missed.
        site.BeginOutputReadLine()
        site.BeginErrorReadLine()
        WaitUntil(Function() siteOutput.ToString().Contains("ACCEPT"), "the update site")
        Return site
    End Function

    Public Sub ChecksForUpdates()
        ' ExplorerCalls gives a file that records what explorer.exe is handed; it is read after
        ' the window closes.
        Dim strCalls As String = ExplorerCalls()
        Dim strVersionFile As String = Path.Combine(ExeDir, "version.txt")
        File.WriteAllText(Path.Combine(ExeDir, "updatesettings.csf"), "CheckForUpdates=True")
        Dim site As Process = StartUpdateSite("Copy Changed Files Vers. 0.0.0.1")
        Try
            Dim app As AppDriver = Launch("")
            Equal("A new version of Copy Changed Files is available. Do you want to download it now?", AwaitMessage(app, "New version available"), "the offer")
            app.Answer("New version available", "Yes")
            WaitUntil(Function() app.Ended(), "the window to close")
        Finally
            ' The site is killed in Finally so a failed check does not leave it running for the
            ' second part.
            site.Kill()
        End Try
        Equal("https://copychangedfiles.example/download", File.ReadAllText(strCalls).Trim(), "what explorer.exe was handed")
        ' The downloaded version.txt is deleted after the check.
        Check(Not File.Exists(strVersionFile), "version.txt was left beside the exe")

        ' This time the site offers the program's own version, so no offer is expected.
        site = StartUpdateSite("Copy Changed Files Vers. " & Version())
        Try
            Dim app As AppDriver = LaunchShown("")
            ' Seeing FILE:version.txt served and the file gone shows the check has finished before
            ' the box is looked for.
            WaitUntil(Function() siteOutput.ToString().Contains("FILE:version.txt") AndAlso Not File.Exists(strVersionFile), "the check")
            ' A question would follow the download within moments.
            Threading.Thread.Sleep(2000)
            ' After the two-second pause, no offer box may be shown.
            Check(app.Message("New version available") Is Nothing, "the program's own version was offered")
            ExitProgram(app)
        Finally
            site.Kill()
        End Try
    End Sub
End Module
