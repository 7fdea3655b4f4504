Imports System.Threading

''' <summary>
''' Runs every test and ends with "N passed, N failed". Start it with no arguments under an X
''' display: the program reads the process's command line to tell a window start from an
''' unattended run.
''' </summary>
Public Module Program
    Public ReadOnly ExeDir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly ExePath As String = Path.Combine(ExeDir, "CopyChangedFiles.exe")
    Public ReadOnly FilesBesideExe() As String = {"lastsettings.csf", "updatesettings.csf", "comparecache.xml", "copychangedfiles_lastsettings.cfs", "version.txt"}
    Public Work As String
    Private ReadOnly launched As List(Of AppDomain) = New List(Of AppDomain)
    Private passed As Integer = 0
    Private failed As Integer = 0

    Public Function Main() As Integer
        Dim saved As Dictionary(Of String, String) = New Dictionary(Of String, String)
        For Each strName As String In FilesBesideExe
            Dim strFile As String = Path.Combine(ExeDir, strName)
            saved(strName) = If(File.Exists(strFile), File.ReadAllText(strFile), Nothing)
        Next
        Dim strLastSavePlace As String = InDomain(Function(d) d.GetRegistry("lastsaveplace"))
        Try
            ' First: the windows of the programs run in this process stay on the display under their
            ' last text, and this test looks for a window by its text.
            Run("job 18: a second start closes", AddressOf WindowTests.SecondInstanceCloses)
            Run("job 3: copies into a dated folder", AddressOf CopyTests.CopiesIntoADatedFolder)
            Run("job 4: stamps the file names", AddressOf CopyTests.StampsTheFileNames)
            Run("job 5: adds to a ZIP archive and updates it", AddressOf CopyTests.AddsToAZipArchive)
            Run("job 6: compares by content", AddressOf CopyTests.ComparesByContent)
            Run("job 7: overwrites, numbers or skips an existing file", AddressOf CopyTests.ExistingDestinationFiles)
            Run("job 8: leaves out excluded names and files over the limit", AddressOf CopyTests.LeavesFilesOut)
            Run("job 9: a test run copies nothing", AddressOf CopyTests.TestRunCopiesNothing)
            Run("job 10: the cut-off moves after a run and is kept", AddressOf CopyTests.MovesTheCutOff)
            Run("job 13: runs unattended, and closes on a missing file", AddressOf CopyTests.RunsUnattended)
            Run("job 1: starts with the window and asks about updates once", AddressOf WindowTests.StartsWithTheWindow)
            Run("job 2: folders and file types set the count to scan", AddressOf WindowTests.FoldersAndFileTypesSetTheCount)
            Run("job 14: settings files are saved, opened and kept", AddressOf WindowTests.SettingsFilesAreKept)
            Run("job 11: a second click cancels a run", AddressOf CopyTests.CancelsARun)
            Run("job 12: a failed copy shows the log, and Open log file opens it", AddressOf CopyTests.ShowsTheLogAfterAFailedCopy)
            Run("job 16: Open destination folder", AddressOf CopyTests.OpensTheDestinationFolder)
            Run("job 17: updates are offered against the update site", AddressOf WindowTests.ChecksForUpdates)
            Run("job 15: Help > About shows name and version", AddressOf WindowTests.AboutShowsNameAndVersion)
        Finally
            For Each kvp As KeyValuePair(Of String, String) In saved
                Dim strFile As String = Path.Combine(ExeDir, kvp.Key)
                If kvp.Value Is Nothing Then File.Delete(strFile) Else File.WriteAllText(strFile, kvp.Value)
            Next
            InDomain(Function(d) As Object
                         d.SetRegistry("lastsaveplace", strLastSavePlace)
                         Return Nothing
                     End Function)
            Directory.Delete(Work, True)
        End Try
        Console.WriteLine("{0} passed, {1} failed", passed, failed)
        ' The threads of a program that a failure left open must not keep this process alive.
        Environment.Exit(If(failed = 0, 0, 1))
        Return 0
    End Function

    Private Sub Run(ByVal strName As String, ByVal test As Action)
        Work = Path.Combine(Path.GetTempPath(), "copychangedfiles-tests")
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Work)
        For Each strFile As String In FilesBesideExe
            File.Delete(Path.Combine(ExeDir, strFile))
        Next
        Try
            test()
            passed += 1
            Console.WriteLine("PASS " & strName)
        Catch ex As Exception
            failed += 1
            Console.WriteLine("FAIL " & strName & ": " & ex.Message)
        Finally
            ' A program left open by a failure may not unload; the next test goes on regardless.
            For Each d As AppDomain In launched
                Dim unload As Thread = New Thread(Sub()
                                                      Try
                                                          AppDomain.Unload(d)
                                                      Catch ex As Exception
                                                      End Try
                                                  End Sub)
                unload.IsBackground = True
                unload.Start()
                unload.Join(20000)
            Next
            launched.Clear()
        End Try
    End Sub

    Public Function InDomain(Of T)(ByVal action As Func(Of AppDriver, T)) As T
        Dim d As AppDomain = AppDomain.CreateDomain("CopyChangedFiles")
        Try
            Return action(DriverIn(d))
        Finally
            AppDomain.Unload(d)
        End Try
    End Function

    Private Function DriverIn(ByVal d As AppDomain) As AppDriver
        Return CType(d.CreateInstanceAndUnwrap(GetType(AppDriver).Assembly.FullName, GetType(AppDriver).FullName), AppDriver)
    End Function

    ''' <summary>
    ''' Starts the program as `mono CopyChangedFiles.exe` does, in an AppDomain of its own.
    ''' lastsaveplace, unless Nothing, is written to the registry first ("" for none).
    ''' </summary>
    Public Function Launch(Optional ByVal strLastSavePlace As String = Nothing) As AppDriver
        Dim d As AppDomain = AppDomain.CreateDomain("CopyChangedFiles")
        Dim app As AppDriver = DriverIn(d)
        If strLastSavePlace IsNot Nothing Then app.SetRegistry("lastsaveplace", strLastSavePlace)
        Dim t As Thread = New Thread(Sub()
                                         Try
                                             d.ExecuteAssembly(ExePath)
                                             d.SetData("ended", True)
                                         Catch ex As Exception
                                             ' Unloaded after a failure: the test has already failed.
                                         End Try
                                     End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        launched.Add(d)
        Return app
    End Function

    ''' <summary>
    ''' Starts the program in a process of its own.
    ''' </summary>
    Public Function StartExe(Optional ByVal strArguments As String = "") As Process
        Dim info As ProcessStartInfo = New ProcessStartInfo("mono", """" & ExePath & """ " & strArguments)
        info.UseShellExecute = False
        info.WorkingDirectory = Work
        Return Process.Start(info)
    End Function

    Public Function Xdotool(ByVal strArguments As String) As String
        Dim info As ProcessStartInfo = New ProcessStartInfo("xdotool", strArguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            Dim strOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return strOut.Trim()
        End Using
    End Function

    ''' <summary>
    ''' Waits, in one xdotool process, for a shown window whose title fits the pattern.
    ''' </summary>
    Public Function XWindow(ByVal strTitlePattern As String) As String
        Dim strId As String = Xdotool("search --sync --onlyvisible --name """ & strTitlePattern & """")
        Check(strId <> String.Empty, "no window " & strTitlePattern)
        Return strId.Split(ControlChars.Lf)(0)
    End Function

    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal strWhat As String, Optional ByVal intSeconds As Integer = 30)
        Dim dtEnd As Date = Date.Now.AddSeconds(intSeconds)
        While Date.Now < dtEnd
            Try
                If condition() Then Exit Sub
            Catch ex As Exception
            End Try
            Thread.Sleep(100)
        End While
        Throw New Exception("timed out waiting for " & strWhat)
    End Sub

    Public Sub Check(ByVal blCondition As Boolean, ByVal strWhat As String)
        If Not blCondition Then Throw New Exception(strWhat)
    End Sub

    Public Sub Equal(ByVal expected As Object, ByVal actual As Object, ByVal strWhat As String)
        If Not Object.Equals(expected, actual) Then Throw New Exception(String.Format("{0}: expected [{1}], got [{2}]", strWhat, expected, actual))
    End Sub

    ''' <summary>
    ''' Writes a file, and its folders, under the work folder and returns its path.
    ''' </summary>
    Public Function WriteFile(ByVal strRelative As String, ByVal strText As String) As String
        Dim strFile As String = Path.Combine(Work, strRelative)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, strText)
        Return strFile
    End Function

    ''' <summary>
    ''' An explorer.exe first on PATH that records what the program hands it, a line a call.
    ''' </summary>
    Public Function ExplorerCalls() As String
        Dim strCalls As String = Path.Combine(Work, "explorer", "calls.txt")
        Dim strExplorer As String = WriteFile("explorer/explorer.exe", "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & strCalls & "'" & vbLf)
        Process.Start("chmod", "+x """ & strExplorer & """").WaitForExit()
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        If Not strPath.StartsWith(Path.GetDirectoryName(strExplorer)) Then Environment.SetEnvironmentVariable("PATH", Path.GetDirectoryName(strExplorer) & ":" & strPath)
        Return strCalls
    End Function

    Public Function Version() As String
        Return Reflection.AssemblyName.GetAssemblyName(ExePath).Version.ToString()
    End Function
End Module
