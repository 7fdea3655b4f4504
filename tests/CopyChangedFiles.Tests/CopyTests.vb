Imports System.Text.RegularExpressions

''' <summary>
''' The copy jobs: unattended runs of `mono CopyChangedFiles.exe job.csf` over a source tree that
''' the test writes, and the window for what only the window does.
''' </summary>
Public Module CopyTests
    ''' <summary>
    ''' Taken once for the whole module, in the yyyy-MM-dd form the tests expect in dated folder and
    ''' archive names.
    ''' </summary>
    Private ReadOnly Stamp As String = Date.Now.ToString("yyyy-MM-dd")
    ''' <summary>
    ''' The run's log, which each run leaves in the system temp folder and the tests read once it
    ''' has finished.
    ''' </summary>
    Private ReadOnly LogFile As String = Path.Combine(Path.GetTempPath(), "logitems.txt")

    ''' <summary>
    ''' With no argument, Path.Combine skips the empty part and gives the src folder itself, with no
    ''' trailing separator.
    ''' </summary>
    Private Function Source(Optional ByVal strRelative As String = "") As String
        Return Path.Combine(Work, "src", strRelative)
    End Function

    ''' <summary>
    ''' Copied relies on this having no trailing separator when it cuts the folder off each listed
    ''' path.
    ''' </summary>
    Private Function Target(Optional ByVal strRelative As String = "") As String
        Return Path.Combine(Work, "out", strRelative)
    End Function

    ''' <summary>
    ''' a.txt and sub/b.txt, written a moment ago, and old.txt, last written yesterday; an empty To.
    ''' </summary>
    Private Sub WriteSource()
        ' WriteFile returns the path it wrote, so its last-write time can be set back in the same
        ' step.
        File.SetLastWriteTime(WriteFile("src/a.txt", "a"), Date.Now.AddSeconds(-5))
        File.SetLastWriteTime(WriteFile("src/sub/b.txt", "b"), Date.Now.AddSeconds(-5))
        ' A day back, old.txt falls before the cut-off in the date-based tests, which leave it
        ' out, while the content comparison copies it anyway.
        File.SetLastWriteTime(WriteFile("src/old.txt", "old"), Date.Now.AddDays(-1))
        ' To exists but holds nothing, so Copied can list it even when a run writes nothing.
        Directory.CreateDirectory(Target())
    End Sub

    ''' <summary>
    ''' Writes job.csf: From src, To out, and these Name=Value lines.
    ''' </summary>
    Private Function Job(ByVal ParamArray settings() As String) As String
        ' With no settings, String.Join gives an empty line; it has no '=', so the settings reader
        ' skips it. The returned path lets window tests launch with the same job.
        Return WriteFile("job.csf", "TextBoxFrom=" & Source() & vbLf & "TextBoxTo=" & Target() & vbLf & String.Join(vbLf, settings) & vbLf)
    End Function

    ''' <summary>
    ''' Runs the program unattended with job.csf, as it stands, and returns the run's log.
    ''' </summary>
    Private Function RunJob() As String
        ' The path is quoted so that a work folder with spaces stays one argument; StartExe runs
        ' mono with Work as the working folder.
        Using p As Process = StartExe("""" & Path.Combine(Work, "job.csf") & """")
            ' A run stuck past a minute is killed and fails this test rather than hanging every
            ' test after it.
            If Not p.WaitForExit(60000) Then p.Kill() : Throw New Exception("the unattended run did not end")
        End Using
        Return File.ReadAllText(LogFile)
    End Function

    ''' <summary>
    ''' The files under To, relative and sorted, joined by ';'.
    ''' </summary>
    Private Function Copied() As String
        Dim names As List(Of String) = New List(Of String)
        For Each strFile As String In Directory.GetFiles(Target(), "*", SearchOption.AllDirectories)
            ' Drops the To folder and its separator, so that Work/out/sub/b.txt becomes sub/b.txt.
            names.Add(strFile.Substring(Target().Length + 1))
        Next
        ' Ordinal order puts '-' before '.', which is why the numbered copies a-2.txt and a-3.txt
        ' are listed ahead of a.txt.
        names.Sort(StringComparer.Ordinal)
        Return String.Join(";", names)
    End Function

    Private Function ZipEntries(ByVal strArchive As String) As String
        Dim entries As List(Of String) = New List(Of String)
        Using z As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(strArchive)
            For Each entry As Ionic.Zip.ZipEntry In z
                Using stream As MemoryStream = New MemoryStream()
                    entry.Extract(stream)
                    ' Each entry becomes name=content, so a check covers both what the archive
                    ' holds and what each file says, for example sub/b.txt=b.
                    entries.Add(entry.FileName & "=" & Text.Encoding.UTF8.GetString(stream.ToArray()))
                End Using
            Next
        End Using
        entries.Sort(StringComparer.Ordinal)
        Return String.Join(";", entries)
    End Function

    Private Function CopiesIn(ByVal strLog As String) As Integer
        ' The log writes this phrase once for each file copied, or, in a test run, once for each
        ' file it would copy.
        Return Regex.Matches(strLog, "Copying file to this location").Count
    End Function

    Public Sub CopiesIntoADatedFolder()
        WriteSource()
        Job("CheckBoxAppendDate=True", "RadioButton_AppendToDir=True")
        Dim strLog As String = RunJob()
        ' old.txt is left out by the date, and sub keeps its place under the dated folder.
        Equal(Stamp & "/a.txt;" & Stamp & "/sub/b.txt", Copied(), "copied files")
        Equal("b", File.ReadAllText(Target(Stamp & "/sub/b.txt")), "content")
        ' The log gives the destination relative to To, with a leading '/'.
        Check(strLog.Contains("Copying file to this location: /" & Stamp & "/sub/b.txt"), "the log: " & strLog)
    End Sub

    Public Sub StampsTheFileNames()
        WriteSource()
        Job("CheckBoxAppendDate=True", "CheckBoxAppendTime=True", "RadioButton_AppendToFilename=True")
        RunJob()
        ' Only the file name is stamped, as date_six-digit-time_name, and the sub folder is kept
        ' as it is.
        Check(Regex.IsMatch(Copied(), "^\d{4}-\d\d-\d\d_\d{6}_a\.txt;sub/\d{4}-\d\d-\d\d_\d{6}_b\.txt$"), "stamped names: " & Copied())
    End Sub

    Public Sub AddsToAZipArchive()
        WriteSource()
        Job("RadioButton_AppendToZIP=True")
        RunJob()
        ' No dated name is asked for, so the archive takes the name of job.csf.
        Equal("a.txt=a;sub/b.txt=b", ZipEntries(Target("job.zip")), "the archive named after the settings file")
        File.WriteAllText(Source("a.txt"), "a2")
        RunJob()
        ' Exactly two entries, with a.txt holding a2: the changed file replaced its entry rather
        ' than being added beside it.
        Equal("a.txt=a2;sub/b.txt=b", ZipEntries(Target("job.zip")), "the updated archive")
        Job("RadioButton_AppendToZIP=True", "CheckBoxAppendDate=True")
        RunJob()
        ' With the date on, the archive is named after the day instead, and a new archive receives
        ' both files.
        Equal("a.txt=a2;sub/b.txt=b", ZipEntries(Target(Stamp & ".zip")), "the stamped archive")
    End Sub

    Public Sub ComparesByContent()
        WriteSource()
        Job("RadioButton_CompareBinary=True")
        RunJob()
        ' Comparing content ignores the dates, so old.txt is copied as well.
        Equal("a.txt;old.txt;sub/b.txt", Copied(), "the first run, old files included")
        Dim strCache As String = File.ReadAllText(Path.Combine(ExeDir, "comparecache.xml"))
        ' One cache entry for each of the three source files, each entry's name and value made of
        ' 64 hex digits.
        Equal(3, Regex.Matches(strCache, "<a[0-9A-F]{64}>[0-9A-F]{64}</a[0-9A-F]{64}>").Count, "cache entries in " & strCache)
        File.WriteAllText(Source("a.txt"), "a2")
        WriteFile("src/new.txt", "n")
        Dim strLog As String = RunJob()
        ' Only the changed a.txt and the new new.txt are copied; b.txt and old.txt match what the
        ' cache holds.
        Equal(2, CopiesIn(strLog), "copies of the second run")
        Equal("a2", File.ReadAllText(Target("a.txt")), "the changed file")
        Equal("a.txt;new.txt;old.txt;sub/b.txt", Copied(), "the second run")

        ' A file that another program holds locked is logged as not copied, and the run goes on.
        Dim app As AppDriver = LaunchWithSettings(Job("RadioButton_CompareBinary=True"))
        ' Four files: a.txt, old.txt, sub/b.txt and new.txt.
        WaitFor(app, "LabelFilesCount", "Text", "File(s) to scan: 4")
        ' FileShare.None is held until the message box is up, so the program's read of a.txt fails
        ' during the run.
        Using locked As FileStream = File.Open(Source("a.txt"), FileMode.Open, FileAccess.Read, FileShare.None)
            app.Click("ButtonCopyChanges")
            AwaitMessage(app, "Problems reading / writing files")
        End Using
        app.Answer("Problems reading / writing files", "OK")
        strLog = File.ReadAllText(LogFile)
        ' Nothing is copied: a.txt could not be read, and the other three are unchanged by
        ' content.
        Check(strLog.Contains("Failed to read file " & Source("a.txt")) AndAlso strLog.Contains("Total files copied: 0"), "the log: " & strLog)
        ExitProgram(app)
    End Sub

    Public Sub ExistingDestinationFiles()
        WriteSource()
        WriteFile("out/a.txt", "kept")
        Job()
        ' a.txt and sub/b.txt are copied; old.txt stays out by date.
        Equal(2, CopiesIn(RunJob()), "copies, one over an existing file")
        Equal("a", File.ReadAllText(Target("a.txt")), "overwritten")
        WriteFile("out/a.txt", "kept")
        Job("RadioButtonAppendNumberToDestination=True")
        RunJob()
        ' The first run finds a.txt and sub/b.txt present and writes the -2 names; the second
        ' finds those too and writes -3.
        RunJob()
        Equal("a-2.txt;a-3.txt;a.txt;sub/b-2.txt;sub/b-3.txt;sub/b.txt", Copied(), "numbered names")
        Equal("kept", File.ReadAllText(Target("a.txt")), "the first file")
        Job("RadioButton_SkipFile=True")
        Equal(0, CopiesIn(RunJob()), "copies when existing files are skipped")
    End Sub

    ''' <summary>
    ''' Patterns are ';'-separated wildcards, case-blind and not anchored; an empty one excludes
    ''' nothing.
    ''' The limit lets a file of exactly that size through.
    ''' </summary>
    Public Sub LeavesFilesOut()
        WriteFile("src/a.txt", "a")
        WriteFile("src/b.tmp", "t")
        ' Also left out: "*.tmp" matches inside b.tmp.bak because the patterns are not anchored.
        WriteFile("src/b.tmp.bak", "t")
        WriteFile("src/Secret.txt", "s")
        WriteFile("src/sub/c.txt", "c")
        WriteFile("src/edge.txt", New String("x"c, 1000))
        WriteFile("src/big.txt", New String("x"c, 1001))
        Directory.CreateDirectory(Target())
        Job("TextBoxExcludedFiles=*.tmp;?ECRET*;", "TextBox_SkipIfFileIsLargerThan=1000")
        RunJob()
        Equal("a.txt;edge.txt;sub/c.txt", Copied(), "copied files")
    End Sub

    Public Sub TestRunCopiesNothing()
        WriteSource()
        Job("CheckBox_TestRun=True", "RadioButton_AppendToZIP=True", "RadioButton_CompareBinary=True")
        Dim strLog As String = RunJob()
        ' Content mode counts old.txt as well, giving three files that would be written into the
        ' archive.
        Check(strLog.Contains("Adding file to ZIP archive: " & Source("sub/b.txt")) AndAlso strLog.Contains("Total files copied: 3 files copied"), "the log: " & strLog)
        ' Beside the program: the files there are deleted before each test, so the file can only
        ' come from this run.
        Check(Not File.Exists(Path.Combine(ExeDir, "comparecache.xml")), "a test run wrote the cache")
        Job("CheckBox_TestRun=True", "CheckBoxAppendDate=True")
        Equal(2, CopiesIn(RunJob()), "files a test run would copy")
        ' Neither run wrote anything under To, not even a dated folder or an archive.
        Equal("", Copied(), "what test runs wrote")
    End Sub

    Public Sub MovesTheCutOff()
        WriteSource()
        ' Two days back, the cut-off lets in old.txt, which is only a day old.
        Job("CheckBox_UpdateAfterRun=True", "CheckBox_SaveTime=True", "AutoSave=True", "DateTimePickerChangedAfterDate=" & Date.Today.AddDays(-2).ToString())
        Equal(3, CopiesIn(RunJob()), "copies after the saved cut-off")
        Dim strSaved As String = Regex.Match(File.ReadAllText(Path.Combine(Work, "job.csf")), "DateTimePickerChangedAfterDate=(.*)").Groups(1).Value
        ' The cut-off saved back into job.csf is within a minute of now; both sides parse and
        ' print dates in the current culture.
        Check(Math.Abs((Convert.ToDateTime(strSaved) - Date.Now).TotalMinutes) < 1, "the saved cut-off: " & strSaved)
        ' Every source file is now older than the saved cut-off.
        Equal(0, CopiesIn(RunJob()), "copies of the next run")
    End Sub

    Public Sub RunsUnattended()
        WriteSource()
        Job("CheckBoxAppendDate=True")
        RunJob()
        Equal(Stamp & "/a.txt;" & Stamp & "/sub/b.txt", Copied(), "copied files")
        ' That file is removed before each test, so finding it would mean the run asked about
        ' updates.
        Check(Not File.Exists(Path.Combine(ExeDir, "updatesettings.csf")), "the run asked about updates")

        Using p As Process = StartExe("""" & Path.Combine(Work, "missing.csf") & """")
            ' xdotool waits for the message box by its title, then presses Return on it; the
            ' program must then exit on its own.
            Xdotool("windowfocus --sync " & XWindow("^Unable to locate settings\.$") & " key Return")
            Check(p.WaitForExit(20000), "the run with a missing file is still open")
        End Using
    End Sub

    ''' <summary>
    ''' In binary mode, where the date controls stay disabled, hashing keeps the run long enough
    ''' for a second click.
    ''' </summary>
    Public Sub CancelsARun()
        For intFile As Integer = 1 To 3000
            WriteFile("src/f" & intFile & ".txt", "f")
        Next
        Directory.CreateDirectory(Target())
        Dim app As AppDriver = LaunchWithSettings(Job("RadioButton_CompareBinary=True"))
        Equal("False", app.Read("DateTimePickerChangedAfterDate", "Enabled"), "the date in binary mode")
        app.SetValue("TextBox_SkipIfFileIsLargerThan", "Text", "2000000")
        ' The program shows the typed limit with group separators.
        Equal("2,000,000", app.Read("TextBox_SkipIfFileIsLargerThan", "Text"), "the size limit shown")
        WaitFor(app, "LabelFilesCount", "Text", "File(s) to scan: 3000")
        app.Click("ButtonCopyChanges")
        WaitUntil(Function() app.Read("LabelStatus", "Text").StartsWith("Files processed:"), "the run")
        ' File > New, were it open to a run, would empty the list that the run goes through.
        app.Click("NewToolStripMenuItem")
        app.Click("ButtonCopyChanges")
        ' The second click ends the run from inside it, and then the run ends itself: each logs its total.
        WaitUntil(Function() Regex.Matches(File.ReadAllText(LogFile), "Total files copied").Count = 2, "the run to stop")
        ' Without a date setting every file lands directly in To, so counting the top level is
        ' enough.
        Dim intCopied As Integer = Directory.GetFiles(Target()).Length
        Check(intCopied > 0 AndAlso intCopied < 3000, intCopied & " of 3000 files copied")
        ' From still holds src, so File > New did not clear the form while the run was going.
        Equal(Source(), app.Read("TextBoxFrom", "Text"), "From after File > New in the run")
        Equal("False", app.Read("DateTimePickerChangedAfterDate", "Enabled"), "the date after a run in binary mode")
        ExitSaving(app)
    End Sub

    ''' <summary>
    ''' A folder stands where a.txt is to go, so CopyFile fails for it.
    ''' </summary>
    Public Sub ShowsTheLogAfterAFailedCopy()
        WriteSource()
        ' Stands in the dated folder, which is where the date setting sends a.txt.
        Directory.CreateDirectory(Target(Stamp & "/a.txt"))
        Dim strCalls As String = ExplorerCalls()
        Dim app As AppDriver = LaunchWithSettings(Job("CheckBoxAppendDate=True"))
        WaitFor(app, "LabelFilesCount", "Text", "File(s) to scan: 3")
        app.Click("ButtonCopyChanges")
        Equal("Some files were not copied, please see log.", AwaitMessage(app, "Problems reading / writing files"), "the message")
        app.Answer("Problems reading / writing files", "OK")
        ' The second tab, which holds ListBoxLog, is brought forward after the failure.
        Equal("1", app.Read("MainTabControl", "SelectedIndex"), "the tab shown")
        Check(app.Read("ListBoxLog", "SelectedItem").EndsWith("Total files copied: 1 files copied"), "the log list ends with " & app.Read("ListBoxLog", "SelectedItem"))
        ' The log records the error code that CopyFile returned for a.txt.
        Check(File.ReadAllText(LogFile).Contains("CopyFile resulted in APIError: 5"), "the log file: " & File.ReadAllText(LogFile))
        Equal("b", File.ReadAllText(Target(Stamp & "/sub/b.txt")), "the file that could be copied")
        app.Click("Button_OpenLogFile")
        WaitUntil(Function() File.Exists(strCalls), "explorer.exe")
        ' The stub explorer.exe placed first on PATH recorded the log file's path as its argument.
        Equal(LogFile, File.ReadAllText(strCalls).Trim(), "what explorer.exe was handed")
        ExitProgram(app)
    End Sub

    Public Sub OpensTheDestinationFolder()
        WriteSource()
        Dim strCalls As String = ExplorerCalls()
        Dim app As AppDriver = LaunchWithSettings(Job("CheckBoxAppendDate=True"))
        ' The dated folder does not exist yet, so explorer.exe is handed To itself.
        app.Click("OpenDestinationFolder_Button")
        WaitUntil(Function() File.Exists(strCalls), "explorer.exe")
        Directory.CreateDirectory(Target(Stamp))
        app.Click("OpenDestinationFolder_Button")
        WaitUntil(Function() File.ReadAllLines(strCalls).Length = 2, "explorer.exe again")
        ' Once the dated folder exists, the second call hands explorer.exe that folder, with a
        ' trailing '/'.
        Equal(Target() & vbLf & Target(Stamp) & "/" & vbLf, File.ReadAllText(strCalls), "what explorer.exe was handed")
        ExitProgram(app)
    End Sub
End Module
