' Copies files from a source tree to a destination when they have changed: either their last-write
' time is after a chosen date, or the SHA-256 hash of their content differs from a cached value.
' The destination is a folder, a copy with a stamped file name, or a ZIP archive. A worker thread
' started at load waits on semNewScan and walks the source tree into the shared filesToScan list.
' InitiateNewScan wakes it, and bStopScan, guarded by semUpdateFilesCount, cuts a running walk
' short. The copy handler uses that list on the UI thread and maps each file through
' ReceivingPath, which relies on strReceivingDir and strToDirDateAppend from
' AddDateTimeRelatedToDestination. Control handlers write every change into AppSettingsFile, and
' while it reports loading they skip scans and destination previews.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32

Imports Ionic.Zip


Partial Public Class CopyChangedFilesMainForm
    ''' <summary>
    ''' Replaced in the Load handler by an instance bound to a settings file, and again by New and
    ''' Open. Every control handler writes into whichever instance is current, and its IsLoading
    ''' flag decides whether a change starts a rescan or refreshes the destination preview.
    ''' </summary>
    Private AppSettingsFile As AppSettings = New AppSettings()
    ''' <summary>
    ''' Set True by prepareSettingsBeforeCopy while a copy runs and False by
    ''' FormUpdateAfterCopyChanges. A click on the copy button during a run finds it True and only
    ''' sets it False, which makes the file loop exit after the current file.
    ''' </summary>
    Private blIsScanning As Boolean = False
    ''' <summary>
    ''' Destination root computed by AddDateTimeRelatedToDestination. In append-to-folder mode it
    ''' already holds the stamp subfolder and a trailing separator; in the other modes it equals the
    ''' destination text box.
    ''' </summary>
    Private strReceivingDir As String = String.Empty
    ''' <summary>
    ''' Reset by prepareSettingsBeforeCopy and increased for each file the loop decides to copy,
    ''' including test runs and ZIP entries not yet saved.
    ''' </summary>
    Private intFilesCopied As Integer = 0
    ''' <summary>
    ''' Stamp built from the current time, such as a time of 9:05:07 giving "090507". File-name mode
    ''' appends "_" to it, and ZIP mode replaces an empty stamp with the archive base name.
    ''' </summary>
    Private strToDirDateAppend As String = String.Empty
    ''' <summary>
    ''' Reset at the start of each copy and set by any read, copy or zip failure; when True at the
    ''' end, a message box points to the log.
    ''' </summary>
    Private blErrorOccured As Boolean = False
    ''' <summary>
    ''' A command-line run forces the copy to build its own file list.
    ''' </summary>
    Private blCommandLineRun As Boolean = False
    ''' <summary>
    ''' Counting semaphore that starts at zero. Each InitiateNewScan adds one permit and the worker
    ''' consumes one per loop turn. Extra permits wake the worker with bNewScan already False, and
    ''' it then does nothing.
    ''' </summary>
    Private Shared semNewScan As Semaphore
    ''' <summary>
    ''' Binary semaphore (initial 1, maximum 1) used as a lock around writes and reads of bStopScan
    ''' and bNewScan between the UI thread and the worker.
    ''' </summary>
    Private Shared semUpdateFilesCount As Semaphore
    ''' <summary>
    ''' Shared by the worker and the copy handler. Nothing means no usable list, because the source
    ''' folder was missing or the walk failed. UpdateFilesCount then keeps the copy buttons
    ''' disabled.
    ''' </summary>
    Public Shared filesToScan As Collection(Of String)
    ''' <summary>
    ''' Aborted in FormClosing, since the worker loops forever and has no other way to end.
    ''' </summary>
    Private tUpdateFilesToScan As Thread
    Private tDoUpdateCheck As Thread
    ''' <summary>
    ''' Hash cache stored as comparecache.xml beside the executable. Under the root element
    ''' "comparecache", each file has a child named "a" plus the hex SHA-256 of its path, whose text
    ''' is the hex SHA-256 of its content.
    ''' </summary>
    Private xmlDoc As Xml.XmlDocument = New Xml.XmlDocument
    Private xmlElem As Xml.XmlElement

    ''' <summary>
    ''' Set by InitiateNewScan and read once per directory by the worker, so a changed setting
    ''' abandons the current walk at the next directory.
    ''' </summary>
    Public Shared bStopScan As Boolean = False
    ''' <summary>
    ''' Starts True so the first permit after load performs a scan.
    ''' </summary>
    Public Shared bNewScan As Boolean = True
    ''' <summary>
    ''' True once any failure has been logged during a copy; at the end it switches the form to the
    ''' log tab.
    ''' </summary>
    Private Shared blReadResult As Boolean = False
    ''' <summary>
    ''' Queue of folders still to visit. Index 0 is the head, new subfolders go at the end, and the
    ''' head is removed after processing, so the walk is breadth-first.
    ''' </summary>
    Public Shared dirsToScan As Collection(Of String) = New Collection(Of String)
    ''' <summary>
    ''' Snapshot of the source and pattern boxes, taken on the UI thread by
    ''' UpdateFilesCountIsScanning so the worker does not read controls.
    ''' </summary>
    Public Shared strFromDir As String = String.Empty
    Public Shared strWildcards As String = String.Empty
    ''' <summary>
    ''' Folder of the executable; comparecache.xml, the last-settings copy, updatesettings.csf and
    ''' the downloaded version file are placed there.
    ''' </summary>
    Public Shared ExeFilePath As String = String.Empty

    ''' <summary>
    ''' The Unicode entry point accepts the "\\?\" extended paths made by ExtendedPathAndUNCsahre,
    ''' and SetLastError lets Err.LastDllError report why a copy failed.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="CopyFile", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function CopyFile(ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Boolean) As Boolean
    End Function

    <DllImport("kernel32.dll", EntryPoint:="CreateDirectory", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function CreateDirectoryK32(ByVal lpPathName As String, ByVal lpSecurityAttributes As CopyChangedFilesMainForm.SecurityAttributes) As Boolean
    End Function

    ''' <summary>
    ''' Sequential layout keeps the fields in declared order, matching the native
    ''' security-attributes structure passed by reference to CreateDirectory.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SecurityAttributes
        Public nLength As UInteger
        Public lpSecurityDescriptor As IntPtr
        Public bInheritHandle As Boolean
    End Structure

    ' Used to update the GUI from the scanning thread.
    Public Delegate Sub UpdateFilesCountThreadedDelegate()

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Opens the picker at the current source folder. Assigning the text also fires
    ''' TextBoxFrom_TextChanged, which signals a scan too; the second permit finds bNewScan cleared
    ''' and does nothing unless it arrives while a walk is running.
    ''' </summary>
    Private Sub ButtonLocateFrom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLocateFrom.Click
        If Me.TextBoxFrom.Text <> String.Empty Then FolderBrowserDialog.SelectedPath = TextBoxFrom.Text
        If FolderBrowserDialog.ShowDialog(Me) = DialogResult.OK Then
            Me.TextBoxFrom.Text = FolderBrowserDialog.SelectedPath
            AppSettingsFile.SetSetting("TextBoxFrom", TextBoxFrom.Text)
            If Not AppSettingsFile.IsLoading() Then InitiateNewScan()
        End If
    End Sub

    ''' <summary>
    ''' Flags are set under the lock before the permit is released, so the woken worker sees
    ''' bNewScan True. A walk already running sees bStopScan True at its next directory and stops,
    ''' and the queued permit then starts a fresh pass.
    ''' </summary>
    Private Sub InitiateNewScan()
        semUpdateFilesCount.WaitOne()
        bStopScan = True
        bNewScan = True
        semUpdateFilesCount.Release()
        semNewScan.Release()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Any list, even an empty one, shows its count and enables copying,
    ''' while Nothing shows the processing message and keeps copying disabled.
    ''' </summary>
    Public Sub UpdateFilesCount()
        If Not filesToScan Is Nothing Then
            LabelFilesCount.Text = "File(s) to scan: " & filesToScan.Count
            UpdateFilesCountScanFinished()
        Else
            LabelFilesCount.Text = "New settings detected. Processing..."
            UpdateFilesCountInitial()
        End If
    End Sub

    ' This sub runs on its own thread and updates the GUI through Invoke.
    Public Sub UpdateFilesToScanThreaded()
        ' Reused on every pass and set to Nothing after each use.
        Dim strDirectories As ReadOnlyCollection(Of String)
        Dim strFiles As ReadOnlyCollection(Of String)
        ' The loop never exits on its own; FormClosing ends it with Thread.Abort.
        While True
            ' Used to control when we want to rescan
            semNewScan.WaitOne()

            ' When a new value has been entered we reinitiate the search.
            If Not AppSettingsFile.IsLoading() And bNewScan Then
                ' Cleared before the walk, so a request that arrives mid-walk sets it again and
                ' causes another pass after this one stops.
                bNewScan = False
                ' Invoke is synchronous, so strFromDir and strWildcards are refreshed from the
                ' text boxes before the walk reads them.
                If Me.InvokeRequired Then
                    Dim d As UpdateFilesCountThreadedDelegate = New UpdateFilesCountThreadedDelegate(AddressOf UpdateFilesCountIsScanning)
                    Me.Invoke(d)
                Else
                    UpdateFilesCountIsScanning()
                End If

                If My.Computer.FileSystem.DirectoryExists(strFromDir) Then

                    semUpdateFilesCount.WaitOne()
                    ' A stop request that came before this point is covered by the pass about to
                    ' start, so it is cleared instead of ending the new walk at once.
                    bStopScan = False
                    semUpdateFilesCount.Release()

                    Try

                        ' The same collection object is emptied and refilled, so a copy that holds
                        ' it sees the change.
                        If Not filesToScan Is Nothing Then filesToScan.Clear()
                        If Not dirsToScan Is Nothing Then dirsToScan.Clear()


                        ' Add the initial directory
                        dirsToScan.Add(strFromDir)

                        ' Example: a source C with subfolders A and B, where A holds A1, is
                        ' visited in the order C, A, B, A1. Each visit queues the folder's
                        ' children, collects its matching files, refreshes the label and removes
                        ' the folder from the head.
                        While dirsToScan.Count > 0

                            semUpdateFilesCount.WaitOne()
                            Dim _bStopScan As Boolean = bStopScan
                            semUpdateFilesCount.Release()
                            ' On a stop the list is emptied rather than set to Nothing, so
                            ' UpdateFilesCount below briefly shows zero files. The permit left by
                            ' InitiateNewScan then starts the replacement pass.
                            If _bStopScan Then
                                semUpdateFilesCount.WaitOne()
                                bStopScan = False
                                semUpdateFilesCount.Release()
                                If filesToScan Is Nothing Then
                                    Exit While
                                Else
                                    filesToScan.Clear()
                                    Exit While
                                End If
                            End If

                            Try
                                ' Get current dirs subdirectories.
                                strDirectories = My.Computer.FileSystem.GetDirectories(dirsToScan(0))
                                For Each s As String In strDirectories
                                    dirsToScan.Add(s)
                                Next
                            Catch ex As Exception
                                ' I'll just ignore any subdirectories I don't have permission to see.
                            Finally
                                strDirectories = Nothing
                            End Try

                            Try
                                ' Get current dirs files
                                strFiles = My.Computer.FileSystem.GetFiles(dirsToScan(0), FileIO.SearchOption.SearchTopLevelOnly, strWildcards.Split(";"c))
                                For Each s As String In strFiles
                                    ' Created only when a file is found. If no pass has ever found
                                    ' one, the list stays Nothing and UpdateFilesCount treats the
                                    ' result as having no list.
                                    If filesToScan Is Nothing Then filesToScan = New Collection(Of String)
                                    filesToScan.Add(s)
                                Next
                            Catch e2 As Exception
                                ' I'll just ignore any files I don't have permission to see.
                            Finally
                                strFiles = Nothing
                            End Try

                            ' I run a sub in the main thread to update the GUI.
                            If Me.InvokeRequired Then
                                Dim d As UpdateFilesCountThreadedDelegate = New UpdateFilesCountThreadedDelegate(AddressOf UpdateFilesCountChangedToAFileToScan)
                                Me.Invoke(d)
                            Else
                                UpdateFilesCountChangedToAFileToScan()
                            End If
                            ' The head is removed only after its children were queued, so the
                            ' queue empties when every reachable folder has been visited.
                            dirsToScan.RemoveAt(0)
                        End While
                    Catch e1 As Exception
                        If Not filesToScan Is Nothing Then filesToScan.Clear()
                        filesToScan = Nothing
                    End Try
                Else
                    If Not filesToScan Is Nothing Then filesToScan.Clear()
                    filesToScan = Nothing
                End If
                ' Final report: enables copying when a list exists, otherwise shows the processing
                ' message.
                If Me.InvokeRequired Then
                    Dim d As UpdateFilesCountThreadedDelegate = New UpdateFilesCountThreadedDelegate(AddressOf UpdateFilesCount)
                    Me.Invoke(d)
                Else
                    UpdateFilesCount()
                End If
            End If
        End While

    End Sub

    ''' <summary>
    ''' Waits on the same semaphore as the scanning worker but does not walk the tree. It only
    ''' refreshes the labels and empties the list when the source folder is missing.
    ''' </summary>
    Public Sub UpdateFilesToScanThreadedOld()
        While True
            semNewScan.WaitOne()
            If Not AppSettingsFile.IsLoading() Then
                If Me.InvokeRequired Then
                    Dim d As UpdateFilesCountThreadedDelegate = New UpdateFilesCountThreadedDelegate(AddressOf UpdateFilesCountIsScanning)
                    Me.Invoke(d)
                Else
                    UpdateFilesCountIsScanning()
                End If
                If Not My.Computer.FileSystem.DirectoryExists(strFromDir) AndAlso Not filesToScan Is Nothing Then filesToScan.Clear()
                If Me.InvokeRequired Then
                    Dim d As UpdateFilesCountThreadedDelegate = New UpdateFilesCountThreadedDelegate(AddressOf UpdateFilesCount)
                    Me.Invoke(d)
                Else
                    UpdateFilesCount()
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Only the setting is stored here; the text change fires TextBoxTo_TextChanged, which
    ''' refreshes the destination preview.
    ''' </summary>
    Private Sub ButtonLoateTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoateTo.Click
        If Me.TextBoxTo.Text <> String.Empty Then FolderBrowserDialog.SelectedPath = TextBoxTo.Text
        If FolderBrowserDialog.ShowDialog(Me) = DialogResult.OK Then
            TextBoxTo.Text = FolderBrowserDialog.SelectedPath
            AppSettingsFile.SetSetting("TextBoxTo", TextBoxTo.Text)
        End If
    End Sub

    ''' <summary>
    ''' Runs entirely on the UI thread, calling DoEvents to keep the form responsive. It optionally
    ''' rescans, then checks each file by date or by hash. Files that qualify are added to a ZIP
    ''' archive or copied with the native CopyFile, and the run ends by saving the archive and hash
    ''' cache and restoring the form.
    ''' </summary>
    Private Sub ButtonCopyChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopyChanges.Click, ButtonCopyChanges_Logpage.Click
        Dim strPreviousDirectory As String

        blErrorOccured = False

        ' The loop changes the process's current directory to resolve relative names, so the old
        ' value is restored at the end.
        strPreviousDirectory = My.Computer.FileSystem.CurrentDirectory
        ' Ensures the Count and For Each below work even when no scan has produced a list.
        If filesToScan Is Nothing Then filesToScan = New Collection(Of String)

        ' With no destination the click does nothing at all.
        If Me.TextBoxTo.Text <> String.Empty Then
            Dim z As Ionic.Zip.ZipFile
            Dim intFilesProcessed As Integer
            Dim dtPrevProgressUpdate As Date

            ' A click during a running copy takes the Else branch, which only clears blIsScanning
            ' so the running loop stops.
            If Not blIsScanning Then

                ' Recomputed at the start of each run so the stamp reflects the moment of this
                ' copy, not the moment a setting last changed.
                AddDateTimeRelatedToDestination()
                prepareSettingsBeforeCopy()
                ListBoxLog.Items.Clear()
                blReadResult = False
                Application.DoEvents()
                AddLogItem(Date.Now.ToShortDateString() & ": Initiating copy process: " & Date.Now.ToShortTimeString())

                z = New Ionic.Zip.ZipFile

                ' If I am going to create a regular zip archive I must know if it already exists.
                ' If so I will add files to it, if not I will create a new one.
                If Me.RadioButton_AppendToZIP.Checked And Not Me.CheckBox_TestRun.Checked Then
                    If My.Computer.FileSystem.FileExists(Me.LabelToDirExample.Text) Then
                        z = Ionic.Zip.ZipFile.Read(Me.LabelToDirExample.Text)
                    Else
                        z = New Ionic.Zip.ZipFile()
                    End If
                    ' Routes per-entry failures during Save to z_ZipError, which logs them and
                    ' skips the entry.
                    AddHandler z.ZipError, AddressOf z_ZipError
                End If

                ' A command-line run requested no background scan, so the list must be
                ' built here.
                If Me.CheckBoxScanBeforeCopy.Checked Or blCommandLineRun Then
                    AddLogItem(Date.Now.ToShortDateString() & ": Scanning directories...")

                    Me.ListBoxLog.SelectedIndex = Me.ListBoxLog.Items.Count - 1
                    If My.Computer.FileSystem.DirectoryExists(strFromDir) Then
                        Try

                            If Not filesToScan Is Nothing Then filesToScan.Clear()
                            If Not dirsToScan Is Nothing Then dirsToScan.Clear()


                            ' Add the initial directory
                            dirsToScan.Add(strFromDir)

                            While dirsToScan.Count > 0
                                Dim strDirectories As ReadOnlyCollection(Of String)
                                Dim strFiles As ReadOnlyCollection(Of String)
                                Try
                                    ' Get current dirs subdirectories.
                                    strDirectories = My.Computer.FileSystem.GetDirectories(dirsToScan(0))
                                    For Each s As String In strDirectories
                                        dirsToScan.Add(s)
                                    Next
                                Catch ex As Exception
                                    ' I'll just ignore any subdirectories I don't have permission to see.
                                Finally
                                    strDirectories = Nothing
                                End Try

                                Try
                                    ' Get current dirs files
                                    strFiles = My.Computer.FileSystem.GetFiles(dirsToScan(0), FileIO.SearchOption.SearchTopLevelOnly, strWildcards.Split(";"c))
                                    For Each s As String In strFiles
                                        ' The collection is not Nothing here because the handler
                                        ' created it at the start.
                                        filesToScan.Add(s)
                                    Next
                                Catch exxx As Exception
                                    ' I'll just ignore any files I don't have permission to see.
                                Finally
                                    strFiles = Nothing
                                End Try
                                ' Called directly because this code already runs on the UI thread.
                                UpdateFilesCountChangedToAFileToScan()
                                dirsToScan.RemoveAt(0)
                            End While
                        Catch ex As Exception
                            If Not filesToScan Is Nothing Then filesToScan.Clear()
                        End Try
                    ElseIf Not filesToScan Is Nothing Then
                        filesToScan.Clear()
                    End If
                    ' Enables the copy buttons and shows the final count.
                    UpdateFilesCount()
                    AddLogItem(Date.Now.ToShortDateString() & ": Scanning directories completed. Found " & filesToScan.Count & " files to process.")
                    Me.ListBoxLog.SelectedIndex = Me.ListBoxLog.Items.Count - 1
                End If

                ' A missing or unreadable cache file gives a fresh document with a declaration and
                ' an empty root, so every file then counts as changed.
                If RadioButton_CompareBinary.Checked Then
                    Try
                        xmlDoc.Load(ExeFilePath & Path.DirectorySeparatorChar & "comparecache.xml")
                        xmlElem = xmlDoc.Item("comparecache")
                    Catch ex As Exception
                        Dim xmlNew As Xml.XmlDeclaration
                        xmlNew = xmlDoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
                        xmlDoc.AppendChild(xmlNew)
                        xmlElem = xmlDoc.CreateElement("comparecache")
                        xmlDoc.AppendChild(xmlElem)
                    End Try
                End If

                ' The maximum equals the number of files, and the bar advances by one per file
                ' whether or not it is copied.
                ProgressBarCopyProgress.Maximum = filesToScan.Count
                intFilesProcessed = 0
                dtPrevProgressUpdate = Now

                For Each s As String In filesToScan
                    intFilesProcessed += 1
                    ProgressBarCopyProgress.Value = intFilesProcessed

                    'Update progressbar every 0.35 second, doing more just slows down the app
                    If dtPrevProgressUpdate.AddSeconds(0.35) < Now Then
                        dtPrevProgressUpdate = Now
                        LabelStatus.Text = "Files processed: " & intFilesProcessed & " of " & filesToScan.Count
                        Application.DoEvents()

                        If Me.RadioButton_CompareBinary.Checked AndAlso Not Me.CheckBox_TestRun.Checked Then
                            ' Saving periodically keeps the cache file up to date with the hashes
                            ' recorded so far during a long run.
                            xmlDoc.Save(ExeFilePath & Path.DirectorySeparatorChar & "comparecache.xml")
                        End If
                    End If

                    ' Exclusion patterns and the size limit are checked first, so excluded files
                    ' are neither hashed nor date-checked.
                    If Not ShouldSkipFile(s) AndAlso Not ShouldSkipFileCheckSize(s) Then

                        Dim bCopyFile As Boolean = False
                        ' Copies when the last-write time is strictly later than the picker value.
                        ' The file is looked up by its bare name after switching the current
                        ' directory to its folder.
                        If RadioButton_CompareDateTimeSize.Checked Then
                            Try
                                My.Computer.FileSystem.CurrentDirectory = s.Substring(0, s.LastIndexOf(Path.DirectorySeparatorChar))
                                If My.Computer.FileSystem.GetFileInfo(s.Substring(s.LastIndexOf(Path.DirectorySeparatorChar) + 1)).LastWriteTime > Me.DateTimePickerChangedAfterDate.Value Then
                                    bCopyFile = True

                                    ' In skip mode an existing destination file, at the path
                                    ' ReceivingPath computes, cancels the copy.
                                    If RadioButton_SkipFile.Checked AndAlso My.Computer.FileSystem.FileExists(ReceivingPath(s)) Then
                                        bCopyFile = False
                                    End If
                                End If
                            Catch Exc As Exception
                                ' Just move on to next file
                                AddLogItem(Date.Now.ToShortDateString() & ": Invalid file location or filename. Skipping file:")
                                AddLogItem(Date.Now.ToShortDateString() & ": " & s)
                                AddLogItem(Date.Now.ToShortDateString() & ": Error details:")
                                AddLogItem(Exc.Message)
                            End Try
                        End If

                        ' Hashes the content and, separately, the UTF-16 bytes of the full path.
                        ' The path hash is the cache key, so the same file reached through a
                        ' differently spelled path gets its own entry.
                        If Me.RadioButton_CompareBinary.Checked Then
                            Try
                                Dim fs As IO.FileStream = System.IO.File.OpenRead(s)
                                Dim SHA256 As System.Security.Cryptography.SHA256Managed = New System.Security.Cryptography.SHA256Managed
                                Dim byteCalculatedHashValue As Byte() = SHA256.ComputeHash(fs)
                                Dim strCalculatedHashValue As String = BitConverter.ToString(byteCalculatedHashValue).Replace("-", String.Empty)

                                Dim byteS As Byte() = New System.Text.UnicodeEncoding().GetBytes(s)
                                Dim strFilePathHash As String = String.Empty
                                byteCalculatedHashValue = SHA256.ComputeHash(byteS)
                                ' XML element names may not begin with a digit, and a hex hash
                                ' may, so the "a" prefix keeps every key a valid element name.
                                strFilePathHash = "a" & BitConverter.ToString(byteCalculatedHashValue).Replace("-", String.Empty)

                                Dim strCacheHashValue As String = String.Empty

                                ' When no element exists for the key, Item returns Nothing and the
                                ' exception is swallowed, leaving the cached value empty so the
                                ' file counts as new.
                                Try
                                    strCacheHashValue = xmlElem.Item(strFilePathHash).InnerXml
                                Catch ex As Exception
                                End Try

                                ' A test run marks the file for copying but leaves the cache
                                ' alone, so the following real run still detects the change.
                                If strCacheHashValue <> strCalculatedHashValue Then

                                    bCopyFile = True

                                    If Not Me.CheckBox_TestRun.Checked Then
                                        If strCacheHashValue = String.Empty Then
                                            Dim xmlNew As Xml.XmlNode
                                            xmlNew = xmlDoc.CreateElement(strFilePathHash)
                                            xmlNew.InnerXml = strCalculatedHashValue
                                            xmlElem.AppendChild(xmlNew)
                                        Else
                                            xmlElem.Item(strFilePathHash).InnerXml = strCalculatedHashValue
                                        End If
                                    End If
                                End If

                                ' The stream is closed after the cache work; a failure earlier in
                                ' the block goes to the handler below.
                                fs.Close()
                                fs.Dispose()
                            Catch Exc As Exception
                                ' A file that cannot be read, such as one locked by another
                                ' process, is not copied and counts as a failed copy.
                                AddLogItem(Date.Now.ToShortDateString() & ": Failed to read file " & s)
                                AddLogItem(Date.Now.ToShortDateString() & ": Unknown function error: " & Exc.Message)
                                blErrorOccured = True
                                blReadResult = True
                            End Try

                        End If


                        If bCopyFile Then

                            Dim strSource As String = String.Empty
                            Dim strDestination As String = String.Empty

                            Try
                                Dim r As String = ReceivingPath(s)
                                ' In ZIP mode ReceivingPath returns the folder inside the archive,
                                ' so UpdateFile places the file there and replaces an entry of the
                                ' same name.
                                If Me.RadioButton_AppendToZIP.Checked Then
                                    If Not Me.CheckBox_TestRun.Checked Then
                                        z.UpdateFile(s, r)
                                    End If
                                ElseIf Not Me.CheckBox_TestRun.Checked Then
                                    Dim CopyAnyway As Boolean = False

                                    ' The destination's parent folder is created first, because
                                    ' CopyFile does not create folders. The current directory is
                                    ' moved to it.
                                    My.Computer.FileSystem.CurrentDirectory = s.Substring(0, s.LastIndexOf(Path.DirectorySeparatorChar))
                                    My.Computer.FileSystem.CreateDirectory(r.Substring(0, r.LastIndexOf(Path.DirectorySeparatorChar)))
                                    My.Computer.FileSystem.CurrentDirectory = r.Substring(0, r.LastIndexOf(Path.DirectorySeparatorChar))
                                    strSource = ExtendedPathAndUNCsahre(s)
                                    strDestination = ExtendedPathAndUNCsahre(r)
                                    ' A failed call is explained by LastDllError, which a
                                    ' successful one may leave set, e.g. 183 after replacing
                                    ' a file. bFailIfExists is False, so an existing
                                    ' destination is overwritten. The extended paths let the
                                    ' copy go past the classic 260-character limit.
                                    Err.Clear()

                                    Dim blCopied As Boolean = CopyFile(strSource, strDestination, False)

                                    ' A successful call is read as "0" whatever LastDllError
                                    ' holds. Every other code becomes an exception, caught below
                                    ' and logged as a failed copy.
                                    Dim strLastDllError As String = If(blCopied, "0", CStr(Err.LastDllError))
                                    Select Case strLastDllError
                                        Case "0"
                                            ' No Error

                                        Case "80"
                                            ' File Already Exists
                                            CopyAnyway = True

                                        Case "2"
                                            ' The system cannot find the file specified.
                                            Throw New ArgumentException("CopyFile: check filepath validity. Error " & strLastDllError & ".")

                                        Case "3"
                                            ' The system cannot find the path specified.
                                            Throw New ArgumentException("CopyFile: cannot find the path specified. Is the network share available? Error " & strLastDllError & ".")

                                        Case "123"
                                            Throw New ArgumentException("CopyFile: invalid characters detected. Error " & strLastDllError & ".")

                                        Case "161"
                                            ' The filename, directory name, or volume label syntax is incorrect.
                                            Throw New ArgumentException("CopyFile: filepath is incorrect. Error " & strLastDllError & ".")

                                        Case "1260"
                                            ' This program is blocked by group policy.
                                            Throw New ArgumentException("CopyFile: this program is blocked by group policy. Error " & strLastDllError & ".")

                                        Case Else
                                            Throw New ArgumentException("CopyFile resulted in APIError: " & strLastDllError)
                                    End Select
                                    ' Error 80 falls back to the managed copy with overwrite
                                    ' enabled, using the ordinary paths instead of the extended
                                    ' ones.
                                    If CopyAnyway Then
                                        My.Computer.FileSystem.CopyFile(s, r, True)
                                        CopyAnyway = False
                                    End If

                                End If
                                ' Also counted in test runs and for ZIP entries, which are written
                                ' only when the archive is saved after the loop.
                                intFilesCopied += 1
                                Label_FilesCopied.Text = intFilesCopied & " files copied"

                                If RadioButton_AppendToZIP.Checked Then
                                    AddLogItem(Date.Now.ToShortDateString() & ": Adding file to ZIP archive: " & s)
                                Else
                                    ' The destination is logged relative to the destination box.
                                    ' With destination D:\dst, the file D:\dst\stamp\a\b.txt is
                                    ' logged as \stamp\a\b.txt.
                                    AddLogItem(Date.Now.ToShortDateString() & "Copying file to this location: " & r.Substring(TextBoxTo.Text.Length))
                                End If

                            Catch exc As Exception
                                ' Just move on.
                                ' Everything that requires an ending step (zip, encrypt) must be in a seperate
                                ' function or be skipped altogether.
                                AddLogItem(Date.Now.ToShortDateString() & ": Failed to copy file from " & strSource & " to " & strDestination)
                                AddLogItem(Date.Now.ToShortDateString() & ": Unknown function error: " & exc.Message)
                                blErrorOccured = True
                                blReadResult = True
                            End Try

                            Me.ListBoxLog.SelectedIndex = Me.ListBoxLog.Items.Count - 1

                        End If
                    End If
                    ' Checked after each file; a stop click handled during DoEvents ends the run
                    ' here.
                    If Not blIsScanning Then Exit For
                Next

                LabelStatus.Text = "Files processed: " & intFilesProcessed & " of " & filesToScan.Count
                ButtonCopyChanges.Text = "Copy changes"
                ButtonCopyChanges_Logpage.Text = "Copy changes"

                ' The archive is written once, after the loop. InvokeErrorEvent sends a failing
                ' entry to z_ZipError instead of aborting the whole save.
                If RadioButton_AppendToZIP.Checked Then
                    LabelStatus.Text = "Saving ZIP archive"
                    Application.DoEvents()

                    If Not CheckBox_TestRun.Checked Then
                        Try
                            z.ZipErrorAction = ZipErrorAction.InvokeErrorEvent
                            z.Save(LabelToDirExample.Text)
                        Catch Exc As Exception
                            blErrorOccured = True
                        End Try
                    End If
                End If
                ' Disposed in every mode, since a ZipFile was created at the start even when the
                ' archive is not used.
                z.Dispose()
            Else
                blIsScanning = False
            End If


            ' The final save also records hashes from files processed after the last periodic
            ' save.
            If Me.RadioButton_CompareBinary.Checked AndAlso Not Me.CheckBox_TestRun.Checked Then
                xmlDoc.Save(ExeFilePath & Path.DirectorySeparatorChar & "comparecache.xml")
            End If

            AddLogItem(Date.Now.ToShortDateString() & ": Total files copied: " & intFilesCopied & " files copied")
            Me.ListBoxLog.SelectedIndex = Me.ListBoxLog.Items.Count - 1
            Me.Label_FilesCopied.Text = String.Empty
            If blErrorOccured Then MessageBox.Show("Some files were not copied, please see log.", "Problems reading / writing files")
            My.Computer.FileSystem.CurrentDirectory = strPreviousDirectory

            ' Moving the picker to now means the next date-mode run picks only files changed after
            ' this run. With CheckBox_SaveTime checked, the ValueChanged handler also stores the
            ' new value.
            If CheckBox_UpdateAfterRun.Checked Then
                DateTimePickerChangedAfterDate.Value = Now
            End If

            LabelStatus.Text = "Files Copied: " & intFilesCopied & " files copied"
            If blReadResult Then
                Me.MainTabControl.SelectedTab = Log_TabPage
            End If
            ' Re-enables the controls, clears blIsScanning and reapplies the compare-mode state of
            ' the date controls.
            FormUpdateAfterCopyChanges()
        End If
    End Sub

    ''' <summary>
    ''' Each entry goes both to the list box and, with a timestamp, to logitems.txt in the temp
    ''' folder. The Load handler deletes that file, so it covers one session.
    ''' </summary>
    Private Function AddLogItem(ByVal e As String)
        My.Computer.FileSystem.WriteAllText(Path.GetTempPath & "logitems.txt", Date.Now & ": " & e & vbCrLf, True)

        ListBoxLog.Items.Add(e)
    End Function

    ''' <summary>
    ''' The limit is in bytes. The box holds a formatted value such as "1,048,576", which Parse with
    ''' NumberStyles.Number turns into 1048576, so a 2000000-byte file is skipped. An empty,
    ''' non-numeric or unreadable value means no skip.
    ''' </summary>
    Private Function ShouldSkipFileCheckSize(ByVal Filepath As String)
        ' Should return true if the file should NOT be copied, false otherwise
        If Me.TextBox_SkipIfFileIsLargerThan.Text = String.Empty Then
            Return False
        ElseIf Not IsNumeric(Me.TextBox_SkipIfFileIsLargerThan.Text) Then
            Return False
        Else
            Try
                Dim lLimit As Int64 = Int64.Parse(Me.TextBox_SkipIfFileIsLargerThan.Text, Globalization.NumberStyles.Number)
                My.Computer.FileSystem.CurrentDirectory = Filepath.Substring(0, Filepath.LastIndexOf(Path.DirectorySeparatorChar))
                If My.Computer.FileSystem.GetFileInfo(Filepath.Substring(Filepath.LastIndexOf(Path.DirectorySeparatorChar) + 1)).Length > lLimit Then
                    Return True
                Else
                    Return False
                End If
            Catch exc As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Each ';'-separated entry becomes a regular expression: '*' turns into '.*', '?' into '.',
    ''' and every other character is taken literally. The match is case-insensitive, tested on
    ''' the file name only and not anchored, so "*.tmp" also excludes "a.tmp.bak". Empty
    ''' entries, as from a trailing ';', are ignored.
    ''' </summary>
    Private Function ShouldSkipFile(ByVal Filepath As String) As Boolean
        ' Should return true if the file should NOT be copied, false otherwise
        If Me.TextBoxExcludedFiles.Text.Trim = String.Empty Then
            Return False
        Else
            Dim strOnlyFilename As String = Filepath.Substring(Filepath.LastIndexOf(Path.DirectorySeparatorChar) + 1)
            Dim strSplitArray() As String = TextBoxExcludedFiles.Text.Split(";"c)
            Dim intCounter As Integer
            For intCounter = strSplitArray.GetLowerBound(0) To strSplitArray.GetUpperBound(0)

                ' Example: the entry "~$*" escapes to "~\$\*", and the wildcard replacement turns
                ' it into "~\$.*", which matches "~$report.docx".
                Dim strTextIn As String = System.Text.RegularExpressions.Regex.Escape(strSplitArray(intCounter))
                strTextIn = strTextIn.Replace("\*", ".*").Replace("\?", ".")
                If strTextIn <> String.Empty AndAlso New System.Text.RegularExpressions.Regex(strTextIn, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Matches(strOnlyFilename).Count > 0 Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Assumes Filepath begins with the source box text, as scanned paths do. With source C:\src
    ''' and file C:\src\a\b.txt the relative part is "\a\b.txt". Folder mode gives strReceivingDir
    ''' plus that part, file-name mode gives strReceivingDir\a\ plus the stamp and "b.txt", and ZIP
    ''' mode gives the archive folder "\a".
    ''' </summary>
    Private Function ReceivingPath(ByVal Filepath As String) As String
        Dim strReturnDir As String
        Dim strExtraDir As String = String.Empty
        strExtraDir = Filepath.Substring(Me.TextBoxFrom.Text.Length)
        strReturnDir = String.Empty

        If Me.RadioButton_AppendToDir.Checked Then
            strReturnDir = strReceivingDir & strExtraDir
        End If

        If Me.RadioButton_AppendToFilename.Checked Then
            Dim strFilename As String = Filepath.Substring(Filepath.LastIndexOf(Path.DirectorySeparatorChar) + 1)
            Dim strFilepath As String = Filepath.Substring(Me.TextBoxFrom.Text.Length)
            strFilepath = strFilepath.Substring(0, Len(strFilepath) - Len(strFilename))
            strReturnDir = strReceivingDir & Path.DirectorySeparatorChar & strFilepath & strToDirDateAppend & strFilename
        End If

        If Me.RadioButton_AppendToZIP.Checked Then
            ' For a file at the source root the relative part "\b.txt" has its last separator at
            ' index 0, giving an empty folder, which is the archive root.
            strReturnDir = strExtraDir.Substring(0, strExtraDir.LastIndexOf(Path.DirectorySeparatorChar))
        End If

        Dim blStartsSlash As Boolean = False
        ' A UNC destination such as \\server\share would lose a leading separator in the collapse
        ' below, so the flag restores it afterwards.
        If strReturnDir.StartsWith(New String(Path.DirectorySeparatorChar, 2)) Then
            blStartsSlash = True
        End If

        ' Replace is not overlapping, so one pass turns a run of three separators into two. Two
        ' passes reduce runs of up to four to a single separator.
        strReturnDir = strReturnDir.Replace(New String(Path.DirectorySeparatorChar, 2), Path.DirectorySeparatorChar)
        strReturnDir = strReturnDir.Replace(New String(Path.DirectorySeparatorChar, 2), Path.DirectorySeparatorChar)

        If blStartsSlash Then
            strReturnDir = Path.DirectorySeparatorChar & strReturnDir
        End If

        ' Example: if D:\dst\b.txt exists, b-2.txt is tried first, then b-3.txt and so on; the
        ' counter starts at 1 and is increased before the first test. The first free name is
        ' returned.
        If Me.RadioButtonAppendNumberToDestination.Checked AndAlso My.Computer.FileSystem.FileExists(strReturnDir) Then
            Dim blReturnDirFound As Boolean = False
            Dim intAppendCount As Integer = 1
            While Not blReturnDirFound
                Dim strExtension As String = Path.GetExtension(strReturnDir)
                Dim strTempReturnDir As String = strReturnDir.Substring(0, strReturnDir.Length - strExtension.Length)
                intAppendCount += 1
                blReturnDirFound = Not My.Computer.FileSystem.FileExists(strTempReturnDir & "-" & intAppendCount & strExtension)

                If blReturnDirFound Then
                    strReturnDir = strTempReturnDir & "-" & intAppendCount & strExtension
                End If
            End While
        End If

        Return strReturnDir

    End Function

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        My.Forms.AboutBox1.ShowDialog()
    End Sub

    ''' <summary>
    ''' The label is set first, so it still shows the raw path when AddDateTimeRelatedToDestination
    ''' skips its work because settings are loading or a box is empty.
    ''' </summary>
    Private Sub TextBoxTo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxTo.TextChanged
        Me.LabelToDirExample.Text = Me.TextBoxTo.Text
        AppSettingsFile.SetSetting("TextBoxTo", TextBoxTo.Text)
        AddDateTimeRelatedToDestination()
    End Sub

    ''' <summary>
    ''' Builds the stamp from the date in year-month-day form and the time as six digits, joined by
    ''' "_" when both are on. It then fills the preview label and strReceivingDir for the chosen
    ''' mode. Nothing is computed while loading or while either folder box is empty, and the stamp
    ''' then stays empty.
    ''' </summary>
    Private Sub AddDateTimeRelatedToDestination()
        strToDirDateAppend = String.Empty
        If Not AppSettingsFile.IsLoading() AndAlso Not (TextBoxTo.Text = String.Empty Or TextBoxFrom.Text = String.Empty) Then
            Dim blEndsWithSlash As Boolean
            If CheckBoxAppendDate.Checked Then
                strToDirDateAppend &= Now.Year & "-" & Now.Month.ToString().PadLeft(2, "0"c) & "-" & Now.Day.ToString().PadLeft(2, "0"c)
            End If

            If CheckBoxAppendTime.Checked Then
                If CheckBoxAppendDate.Checked Then
                    strToDirDateAppend &= "_"
                End If
                strToDirDateAppend &= Now.Hour.ToString().PadLeft(2, "0"c) & Now.Minute.ToString().PadLeft(2, "0"c) & Now.Second.ToString().PadLeft(2, "0"c)
            End If

            blEndsWithSlash = True
            ' Reading the last character is safe here because the guard above requires a non-empty
            ' destination.
            If TextBoxTo.Text.Substring(TextBoxTo.Text.Length - 1, 1) <> Path.DirectorySeparatorChar Then
                blEndsWithSlash = False
            End If

            LabelToDirExample.Text = TextBoxTo.Text

            If RadioButton_AppendToDir.Checked Then
                If Not blEndsWithSlash Then
                    LabelToDirExample.Text &= Path.DirectorySeparatorChar
                End If
                LabelToDirExample.Text &= strToDirDateAppend & Path.DirectorySeparatorChar
            End If

            ' Captured before the file-name and ZIP suffixes are added. In those modes it equals
            ' the destination box; in folder mode it includes the stamp folder.
            strReceivingDir = LabelToDirExample.Text

            If RadioButton_AppendToFilename.Checked Then
                If Not blEndsWithSlash Then
                    LabelToDirExample.Text &= Path.DirectorySeparatorChar
                End If
                If strToDirDateAppend <> String.Empty Then
                    ' The separator is added only when a stamp exists, so with no stamp the file
                    ' name is left as it is.
                    strToDirDateAppend &= "_"
                End If
                LabelToDirExample.Text &= strToDirDateAppend & "Filename.ext"
            End If

            If RadioButton_AppendToZIP.Checked Then
                If Not blEndsWithSlash Then
                    LabelToDirExample.Text &= Path.DirectorySeparatorChar
                End If
                ' With no stamp the archive takes the settings file's name up to its first dot, so
                ' nightly.backup.csf gives nightly.zip. Without a settings path it falls back to
                ' CopyChangedFiles.zip.
                If strToDirDateAppend = String.Empty Then
                    If AppSettingsFile.SettingsFilepath() <> String.Empty Then
                        strToDirDateAppend = AppSettingsFile.SettingsFilepath().Substring(AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar) + 1)
                        strToDirDateAppend = strToDirDateAppend.Substring(0, strToDirDateAppend.IndexOf("."))
                    Else
                        strToDirDateAppend = "CopyChangedFiles"
                    End If
                End If
                LabelToDirExample.Text &= strToDirDateAppend & ".zip"
            End If

            ' Collapses doubled separators in one pass and, for a path beginning with two
            ' separators, puts one back so a UNC destination stays valid.
            If LabelToDirExample.Text.Length > 2 AndAlso LabelToDirExample.Text.Substring(0, 2) = New String(Path.DirectorySeparatorChar, 2) Then
                LabelToDirExample.Text = Path.DirectorySeparatorChar & LabelToDirExample.Text.Replace(New String(Path.DirectorySeparatorChar, 2), Path.DirectorySeparatorChar)
            Else
                LabelToDirExample.Text = LabelToDirExample.Text.Replace(New String(Path.DirectorySeparatorChar, 2), Path.DirectorySeparatorChar)
            End If
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' With auto-save on, changed settings are saved at once. Otherwise answering No cancels the
    ''' close and Yes continues to the saving at the end. The settings path is stored in a per-user
    ''' registry value and read back on the next start.
    ''' </summary>
    Private Sub CopyChangedFilesMainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        If AppSettingsFile.IsChanged() Then
            If AppSettingsFile.GetSetting("AutoSave") = "True" Then
                AppSettingsFile.SaveSettings()
            Else
                If MessageBox.Show("Save current settings?", "Save settings", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If

        Me.setHKEYValueString("lastsaveplace", AppSettingsFile.SettingsFilepath())
        If Not tUpdateFilesToScan Is Nothing Then
            ' Abort is needed because the worker waits on the semaphore forever. The update-check
            ' thread is aborted only when it is still running.
            tUpdateFilesToScan.Abort()
            If Not tDoUpdateCheck Is Nothing AndAlso tDoUpdateCheck.IsAlive Then
                tDoUpdateCheck.Abort()
            End If
        End If

        If AppSettingsFile.SettingsFilepath() <> String.Empty Then
            AppSettingsFile.SaveSettings()
            ' Besides saving in place, a copy is written beside the executable under a fixed name.
            AppSettingsFile.SaveSettingsAs(ExeFilePath & Path.DirectorySeparatorChar & "copychangedfiles_lastsettings.cfs")
        End If
    End Sub

    ''' <summary>
    ''' Looks for a resource named "CopyChangedFiles." plus the requested assembly's simple name
    ''' plus ".dll". A request for Ionic.Zip therefore reads CopyChangedFiles.Ionic.Zip.dll. When no
    ''' such resource exists, Nothing lets the load fail as usual.
    ''' </summary>
    Private Function MyResolveEventHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As [Assembly]
        ' This handler is called only when the common language runtime tries to load the assembly and fails.
        Dim myAssembly As [Assembly]

        ' The missing assembly is embedded as a resource.
        Dim strTempAssmbly As String = "CopyChangedFiles." & New AssemblyName(args.Name).Name & ".dll"
        [Assembly].GetExecutingAssembly().GetManifestResourceNames()

        Using stream As Stream = [Assembly].GetExecutingAssembly().GetManifestResourceStream(strTempAssmbly)
            If stream Is Nothing Then Return Nothing
            Dim arrBytes(CInt(stream.Length - 1)) As Byte
            stream.Read(arrBytes, 0, arrBytes.Length)

            ' Load temp assembly object
            myAssembly = [Assembly].Load(arrBytes)
        End Using

        Return myAssembly ' Return the newly loaded assembly.
    End Function

    Private Sub CopyChangedFilesMainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registered first, so an embedded assembly such as Ionic.Zip can be loaded when it is
        ' first needed.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf MyResolveEventHandler

        Try
            My.Computer.FileSystem.DeleteFile(Path.GetTempPath & "logitems.txt")
        Catch ex As Exception
        End Try

        Try
            AddLogItem("Loading settings...")
            Dim cmdLine() As String = Environment.GetCommandLineArgs()
            ExeFilePath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)

            ' The CodeBase's folder reads "file:\C:\folder" on Windows and "file:/folder" elsewhere.
            If ExeFilePath.Substring(0, 6) = "file:" & Path.DirectorySeparatorChar Then
                ' Example: "file:\C:\tools" becomes "C:\tools" after dropping five characters and
                ' the leading backslash.
                ExeFilePath = ExeFilePath.Substring(5).TrimStart("\"c)
            End If

            Dim strSave As String = Me.getHKEYValueString("lastsaveplace")

            ' The registry value from the last close takes precedence; without it,
            ' lastsettings.csf beside the executable is used.
            If strSave = String.Empty Then strSave = ExeFilePath & Path.DirectorySeparatorChar & "lastsettings.csf"

            ' A first argument names the settings file to use. If that file is missing, the form
            ' reports it and closes without loading.
            If cmdLine.Length > 1 Then
                Dim NewFile As String = cmdLine(1)

                If My.Computer.FileSystem.FileExists(NewFile) Then
                    strSave = NewFile
                Else
                    MessageBox.Show("Unable to locate settings file in: " & NewFile & ".", "Unable to locate settings.", MessageBoxButtons.OK)
                    Me.Close()
                    Exit Sub
                End If
            End If

            AppSettingsFile = New AppSettings(strSave)

            UpdateFormTitleToReflectSavedFilename("Settings: " & AppSettingsFile.SettingsFilepath().Substring(AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar) + 1) & ".")

            ' The update check and its first-run question are only done when no settings file was
            ' passed on the command line.
            If cmdLine.Length <= 1 Then
                CheckForUpdates()
            End If

            ' Created before the settings are applied and before the worker starts, since
            ' InitiateNewScan and the worker both use them. The second argument of the first one
            ' is its maximum count.
            semNewScan = New Semaphore(0, 9999)
            semUpdateFilesCount = New Semaphore(1, 1)

            ' Load saved settings to the various form controls
            LoadSettingsToFormControls()

            tUpdateFilesToScan = New Thread(AddressOf UpdateFilesToScanThreaded)
            tUpdateFilesToScan.Start()

            If ApplicationAlreadyRunning() Then
                MessageBox.Show("Another instance of this application is already running", "Check Update", MessageBoxButtons.OK)
                Me.Close()
                Exit Sub
            End If

            UpdateIcon()

            ' A command-line run starts no background scan. UpdateFilesCountIsScanning fills
            ' strFromDir and strWildcards for the synchronous scan in the copy handler, and the
            ' timer starts the copy once the message loop runs.
            If cmdLine.Length > 1 Then
                If My.Computer.FileSystem.FileExists(cmdLine(1)) Then
                    blCommandLineRun = True
                    AddDateTimeRelatedToDestination()
                    UpdateFilesCount()
                    UpdateFilesCountIsScanning()
                    Me.CommandLineTimer.Enabled = True
                    Exit Sub
                End If
                blCommandLineRun = False
            End If

            ' Interactive start: signals the worker for the first scan.
            If Not AppSettingsFile.IsLoading() And Not blCommandLineRun Then InitiateNewScan()

        Catch ex As Exception
            AddLogItem(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The timer is disabled first so the copy runs once. Closing afterwards goes through
    ''' FormClosing, which saves or prompts as usual.
    ''' </summary>
    Private Sub CommandLineTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CommandLineTimer.Tick
        Me.CommandLineTimer.Enabled = False
        ButtonCopyChanges_Click(sender, e)
        Me.Close()
    End Sub

    ''' <summary>
    ''' A stored value of "True" checks the control and anything else unchecks it. Each assignment
    ''' fires its change handler, which writes the value back into the settings. IsLoading stays
    ''' True until the end, so those handlers neither scan nor rebuild the preview.
    ''' </summary>
    Private Sub LoadSettingsToFormControls()

        TextBoxFrom.Text = AppSettingsFile.GetSetting("TextBoxFrom")
        TextBoxTo.Text = AppSettingsFile.GetSetting("TextBoxTo")
        TextBoxFileTypes.Text = AppSettingsFile.GetSetting("TextBoxFileTypes")
        TextBoxExcludedFiles.Text = AppSettingsFile.GetSetting("TextBoxExcludedFiles")

        If AppSettingsFile.GetSetting("CheckBox_SaveLogFile") = "True" Then
            Me.CheckBox_SaveLogFile.Checked = True
        Else
            Me.CheckBox_SaveLogFile.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBox_TestRun") = "True" Then
            Me.CheckBox_TestRun.Checked = True
        Else
            Me.CheckBox_TestRun.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBoxAppendDate") = "True" Then
            Me.CheckBoxAppendDate.Checked = True
        Else
            Me.CheckBoxAppendDate.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBoxAppendTime") = "True" Then
            Me.CheckBoxAppendTime.Checked = True
        Else
            Me.CheckBoxAppendTime.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBoxOverWriteDestination") = "True" Then
            Me.CheckBoxOverWriteDestination.Checked = True
        Else
            Me.CheckBoxOverWriteDestination.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBoxScanBeforeCopy") = "True" Then
            Me.CheckBoxScanBeforeCopy.Checked = True
        Else
            Me.CheckBoxScanBeforeCopy.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBox_UpdateAfterRun") = "True" Then
            Me.CheckBox_UpdateAfterRun.Checked = True
        Else
            Me.CheckBox_UpdateAfterRun.Checked = False
        End If

        If AppSettingsFile.GetSetting("CheckBox_SaveTime") = "True" Then
            Me.CheckBox_SaveTime.Checked = True
        Else
            Me.CheckBox_SaveTime.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButton_AppendToDir") = "True" Then
            Me.RadioButton_AppendToDir.Checked = True
        Else
            Me.RadioButton_AppendToDir.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButton_AppendToFilename") = "True" Then
            Me.RadioButton_AppendToFilename.Checked = True
        Else
            Me.RadioButton_AppendToFilename.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButton_AppendToZIP") = "True" Then
            Me.RadioButton_AppendToZIP.Checked = True
        Else
            Me.RadioButton_AppendToZIP.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButtonOverWriteDestination") = "True" Then
            Me.RadioButtonOverWriteDestination.Checked = True
        Else
            Me.RadioButtonOverWriteDestination.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButtonAppendNumberToDestination") = "True" Then
            Me.RadioButtonAppendNumberToDestination.Checked = True
        Else
            Me.RadioButtonAppendNumberToDestination.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButton_SkipFile") = "True" Then
            Me.RadioButton_SkipFile.Checked = True
        Else
            Me.RadioButton_SkipFile.Checked = False
        End If

        ' Make sure one of the actions for existing files is selected.
        If Not Me.RadioButtonOverWriteDestination.Checked AndAlso Not Me.RadioButtonAppendNumberToDestination.Checked AndAlso Not Me.RadioButton_SkipFile.Checked Then
            Me.RadioButtonOverWriteDestination.Checked = True
        End If

        If AppSettingsFile.GetSetting("RadioButton_CompareBinary") = "True" Then
            Me.RadioButton_CompareBinary.Checked = True
        Else
            Me.RadioButton_CompareBinary.Checked = False
        End If

        If AppSettingsFile.GetSetting("RadioButton_CompareDateTimeSize") = "True" Then
            Me.RadioButton_CompareDateTimeSize.Checked = True
        Else
            Me.RadioButton_CompareDateTimeSize.Checked = False
        End If

        ' When neither compare mode was stored, date comparison is chosen.
        If Not Me.RadioButton_CompareBinary.Checked AndAlso Not Me.RadioButton_CompareDateTimeSize.Checked Then
            Me.RadioButton_CompareDateTimeSize.Checked = True
        End If

        ' When no destination mode was stored, folder mode is chosen.
        If Not Me.RadioButton_AppendToDir.Checked AndAlso Not Me.RadioButton_AppendToFilename.Checked AndAlso Not Me.RadioButton_AppendToZIP.Checked Then
            Me.RadioButton_AppendToDir.Checked = True
        End If

        Try
            ' An empty or non-numeric stored limit throws and leaves the box unchanged. A number
            ' such as 1048576 is written as text, and the TextChanged handler reformats it to
            ' "1,048,576".
            Me.TextBox_SkipIfFileIsLargerThan.Text = Convert.ToInt64(AppSettingsFile.GetSetting("TextBox_SkipIfFileIsLargerThan"))
        Catch exc As Exception
            ' Text should've been set in AppSettings File
        End Try

        If Me.CheckBox_SaveTime.Checked Then
            ' With CheckBox_SaveTime the stored date is restored; otherwise the picker starts at
            ' midnight of today.
            DateTimePickerChangedAfterDate.Value = Convert.ToDateTime(AppSettingsFile.GetSetting("DateTimePickerChangedAfterDate"))
        Else
            Me.DateTimePickerChangedAfterDate.Value = DateSerial(Now.Year, Now.Month, Now.Day)
        End If

        UpdateIcon()

        ' Loading ends here, and the destination preview is then computed once with all controls
        ' in place.
        AppSettingsFile.SetLoading(False)

        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub CheckBoxAppendDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAppendDate.CheckedChanged
        AppSettingsFile.SetSetting("CheckBoxAppendDate", CheckBoxAppendDate.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        AppSettingsFile.SaveSettings()
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        SaveFileDialog.Filter = "Copy Changed Files Settings *.csf|*.csf"
        If AppSettingsFile.SettingsFilepath() <> String.Empty Then
            SaveFileDialog.InitialDirectory = AppSettingsFile.SettingsFilepath().Substring(0, AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar))
        Else
            SaveFileDialog.InitialDirectory = ExeFilePath
        End If
        If SaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SaveFileDialog.FileName <> String.Empty Then
                AppSettingsFile.SaveSettingsAs(SaveFileDialog.FileName)
                UpdateFormTitleToReflectSavedFilename("Settings: " & AppSettingsFile.SettingsFilepath().Substring(AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar) + 1) & ".")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loading is switched on before the controls are filled. LoadSettingsToFormControls switches
    ''' it off again, so the IsLoading check below passes and a fresh scan starts.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        OpenFileDialog.Filter = "Copy Changed Files Settings *.csf|*.csf"
        If AppSettingsFile.SettingsFilepath() <> String.Empty Then
            OpenFileDialog.InitialDirectory = AppSettingsFile.SettingsFilepath().Substring(0, AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar))
        Else
            OpenFileDialog.InitialDirectory = ExeFilePath
        End If
        If OpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog.FileName <> String.Empty Then
                AppSettingsFile.LoadSettingsFromFilepath(OpenFileDialog.FileName)
                AppSettingsFile.SetLoading(True)
                LoadSettingsToFormControls()
                UpdateFormTitleToReflectSavedFilename("Settings: " & AppSettingsFile.SettingsFilepath().Substring(AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar) + 1) & ".")
                If Not AppSettingsFile.IsLoading() Then InitiateNewScan()
            End If
        End If
    End Sub

    Private Sub CheckBoxOverWriteDestination_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxOverWriteDestination.CheckedChanged
        AppSettingsFile.SetSetting("CheckBoxOverWriteDestination", CheckBoxOverWriteDestination.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub TextBoxFileTypes_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFileTypes.TextChanged
        AppSettingsFile.SetSetting("TextBoxFileTypes", Me.TextBoxFileTypes.Text)
        If Not AppSettingsFile.IsLoading() Then InitiateNewScan()
    End Sub

    Private Sub UpdateFilesCountIsScanning()
        ButtonCopyChanges.Enabled = False
        ButtonCopyChanges.Text = "Scanning..."
        ButtonCopyChanges_Logpage.Enabled = False
        ButtonCopyChanges_Logpage.Text = "Scanning..."
        strFromDir = TextBoxFrom.Text
        strWildcards = TextBoxFileTypes.Text
        If strWildcards = String.Empty Then strWildcards = "*.*"
        LabelFilesCount.Text = "Locating files to process..."
    End Sub

    Private Sub UpdateFilesCountChangedToAFileToScan()
        If Not filesToScan Is Nothing Then LabelFilesCount.Text = "Files to be processed: " & filesToScan.Count & " (scanning...)"
    End Sub

    Private Sub UpdateFilesCountScanFinished()
        ButtonCopyChanges.Enabled = True
        ButtonCopyChanges.Text = "Copy changes"
        ButtonCopyChanges_Logpage.Enabled = True
        ButtonCopyChanges_Logpage.Text = "Copy changes"
    End Sub

    Private Sub UpdateFilesCountInitial()
        ButtonCopyChanges.Enabled = False
        ButtonCopyChanges.Text = "Copy changes"
        ButtonCopyChanges_Logpage.Enabled = False
        ButtonCopyChanges_Logpage.Text = "Copy changes"
    End Sub

    Private Sub prepareSettingsBeforeCopy()
        blIsScanning = True
        ButtonCopyChanges.Text = "Preparing..."
        ButtonCopyChanges_Logpage.Text = "Preparing..."
        Application.DoEvents()

        LabelStatus.Text = "Preparing..."

        TextBoxFrom.Enabled = False
        TextBoxTo.Enabled = False
        TextBoxFileTypes.Enabled = False
        TextBox_SkipIfFileIsLargerThan.Enabled = False
        CheckBoxAppendDate.Enabled = False
        CheckBox_TestRun.Enabled = False
        CheckBox_SaveLogFile.Enabled = False
        CheckBoxAppendTime.Enabled = False
        CheckBoxOverWriteDestination.Enabled = False
        ButtonLoateTo.Enabled = False
        ButtonLocateFrom.Enabled = False
        TextBoxExcludedFiles.Enabled = False
        CheckBoxScanBeforeCopy.Enabled = False
        intFilesCopied = 0
        DateTimePickerChangedAfterDate.Enabled = False
        CheckBox_SaveTime.Enabled = False
        CheckBox_UpdateAfterRun.Enabled = False
        RadioButton_AppendToDir.Enabled = False
        RadioButton_AppendToFilename.Enabled = False
        RadioButton_AppendToZIP.Enabled = False
        RadioButton_CompareBinary.Enabled = False
        RadioButton_CompareDateTimeSize.Enabled = False
        RadioButtonOverWriteDestination.Enabled = False
        RadioButtonAppendNumberToDestination.Enabled = False
        RadioButton_SkipFile.Enabled = False
        NewToolStripMenuItem.Enabled = False
        OpenToolStripMenuItem.Enabled = False
    End Sub

    Private Sub FormUpdateAfterCopyChanges()
        blIsScanning = False

        TextBoxFrom.Enabled = True
        TextBoxTo.Enabled = True
        TextBoxFileTypes.Enabled = True
        TextBox_SkipIfFileIsLargerThan.Enabled = True
        DateTimePickerChangedAfterDate.Enabled = True
        CheckBoxAppendDate.Enabled = True
        CheckBox_TestRun.Enabled = True
        CheckBox_SaveLogFile.Enabled = True
        CheckBoxAppendTime.Enabled = True
        CheckBoxOverWriteDestination.Enabled = True
        ButtonLoateTo.Enabled = True
        ButtonLocateFrom.Enabled = True
        TextBoxExcludedFiles.Enabled = True
        CheckBoxScanBeforeCopy.Enabled = True
        ProgressBarCopyProgress.Value = 0
        CheckBox_SaveTime.Enabled = True
        CheckBox_UpdateAfterRun.Enabled = True
        RadioButton_AppendToDir.Enabled = True
        RadioButton_AppendToFilename.Enabled = True
        RadioButton_AppendToZIP.Enabled = True
        RadioButton_CompareBinary.Enabled = True
        RadioButton_CompareDateTimeSize.Enabled = True
        RadioButtonOverWriteDestination.Enabled = True
        RadioButtonAppendNumberToDestination.Enabled = True
        RadioButton_SkipFile.Enabled = True
        NewToolStripMenuItem.Enabled = True
        OpenToolStripMenuItem.Enabled = True

        setCompareStatus()
    End Sub

    Public Sub setCompareStatus()
        If Me.RadioButton_CompareBinary.Checked Then
            Me.DateTimePickerChangedAfterDate.Enabled = False
            Me.CheckBox_SaveTime.Enabled = False
            Me.CheckBox_UpdateAfterRun.Enabled = False
        Else
            Me.DateTimePickerChangedAfterDate.Enabled = True
            Me.CheckBox_SaveTime.Enabled = True
            Me.CheckBox_UpdateAfterRun.Enabled = True
        End If
    End Sub

    Private Sub TextBoxExcludedFiles_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxExcludedFiles.TextChanged
        AppSettingsFile.SetSetting("TextBoxExcludedFiles", TextBoxExcludedFiles.Text)
    End Sub

    ''' <summary>
    ''' The control resets fire their change handlers against the current settings object before a
    ''' blank AppSettings replaces it. Loading is then switched off and one scan is requested
    ''' explicitly.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NewToolStripMenuItem.Click
        Me.TextBoxFrom.Text = String.Empty
        Me.TextBoxTo.Text = String.Empty
        Me.TextBoxFileTypes.Text = "*.*"
        Me.TextBoxExcludedFiles.Text = String.Empty
        CheckBoxAppendDate.Checked = True
        CheckBox_SaveLogFile.Checked = False
        CheckBox_TestRun.Checked = False
        CheckBoxOverWriteDestination.Checked = True
        RadioButtonOverWriteDestination.Checked = True
        RadioButtonAppendNumberToDestination.Checked = False
        RadioButton_SkipFile.Checked = False
        DateTimePickerChangedAfterDate.Value = DateSerial(Now.Year, Now.Month, Now.Day)
        AppSettingsFile = New AppSettings()
        UpdateFormTitleToReflectSavedFilename("Settings: " & AppSettingsFile.SettingsFilepath().Substring(AppSettingsFile.SettingsFilepath().LastIndexOf(Path.DirectorySeparatorChar) + 1) & ".")
        UpdateIcon()
        AppSettingsFile.SetLoading(False)
        InitiateNewScan()
    End Sub

    ''' <summary>
    ''' Yes opens the download page and closes the form; No and Cancel leave everything as it is.
    ''' </summary>
    Private Sub AskToDownloadUpdate()
        If MessageBox.Show("A new version of Copy Changed Files is available. Do you want to download it now?", "New version available", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Process.Start("explorer.exe", "https://copychangedfiles.example/download")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs on its own thread. The version text is downloaded into the executable's folder, read,
    ''' deleted, and compared exactly with "Copy Changed Files Vers. " plus the assembly version.
    ''' Any difference, including extra whitespace, asks on the UI thread, and any failure such as
    ''' no network is ignored.
    ''' </summary>
    Public Sub doUpdateCheckThreaded()
        Dim wc As System.Net.WebClient = New System.Net.WebClient
        Try
            wc.DownloadFile("https://copychangedfiles.example/version.txt", ExeFilePath & Path.DirectorySeparatorChar & "version.txt")
            Dim strVersion As String = My.Computer.FileSystem.ReadAllText(ExeFilePath & Path.DirectorySeparatorChar & "version.txt")
            ' Deleted before the question: a Yes closes the form, whose closing aborts this thread.
            My.Computer.FileSystem.DeleteFile(ExeFilePath & Path.DirectorySeparatorChar & "version.txt")
            If strVersion <> String.Format("Copy Changed Files Vers. {0}", My.Application.Info.Version.ToString) Then
                If Me.InvokeRequired Then
                    Dim d As UpdateFilesCountThreadedDelegate = New UpdateFilesCountThreadedDelegate(AddressOf AskToDownloadUpdate)
                    Me.Invoke(d)
                Else
                    AskToDownloadUpdate()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A separate settings file beside the executable holds the choice. The question is asked only
    ''' while that file is missing, and it is saved afterwards so the question is not repeated.
    ''' </summary>
    Private Sub CheckForUpdates()
        Dim UpdateSettings As AppSettings = New AppSettings(ExeFilePath & Path.DirectorySeparatorChar & "updatesettings.csf")
        UpdateSettings.SetLoading(False)
        If Not My.Computer.FileSystem.FileExists(ExeFilePath & Path.DirectorySeparatorChar & "updatesettings.csf") Then
            If MessageBox.Show("Do you want Copy Changed Files to check for updates when it starts?", "Check for updates", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                UpdateSettings.SetSetting("CheckForUpdates", True)
            Else
                UpdateSettings.SetSetting("CheckForUpdates", False)
            End If
        End If
        If UpdateSettings.GetSetting("CheckForUpdates") = "True" Then
            tDoUpdateCheck = New Thread(AddressOf doUpdateCheckThreaded)
            tDoUpdateCheck.Start()
        End If
        UpdateSettings.SaveSettings()
        UpdateSettings = Nothing
    End Sub

    Private Sub CheckBoxAppendTime_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxAppendTime.CheckedChanged
        AppSettingsFile.SetSetting("CheckBoxAppendTime", CheckBoxAppendTime.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub CheckBoxScanBeforeCopy_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxScanBeforeCopy.CheckedChanged
        AppSettingsFile.SetSetting("CheckBoxScanBeforeCopy", CheckBoxScanBeforeCopy.Checked)
    End Sub

    Private Sub CheckBox_UpdateAfterRun_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox_UpdateAfterRun.CheckedChanged
        AppSettingsFile.SetSetting("CheckBox_UpdateAfterRun", CheckBox_UpdateAfterRun.Checked)
    End Sub

    ''' <summary>
    ''' Saving the current date when the box is ticked covers a picker that is never changed
    ''' afterwards. ValueChanged keeps the value current from then on. While settings load, the
    ''' saved date is still to be read into the picker, so it is left as it is.
    ''' </summary>
    Private Sub CheckBox_SaveTime_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox_SaveTime.CheckedChanged
        AppSettingsFile.SetSetting("CheckBox_SaveTime", CheckBox_SaveTime.Checked)
        If CheckBox_SaveTime.Checked AndAlso Not AppSettingsFile.IsLoading() Then
            AppSettingsFile.SetSetting("DateTimePickerChangedAfterDate", DateTimePickerChangedAfterDate.Value.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Only stores the value while saving the date is enabled, matching the restore in
    ''' LoadSettingsToFormControls.
    ''' </summary>
    Private Sub DateTimePickerChangedAfterDate_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DateTimePickerChangedAfterDate.ValueChanged
        If CheckBox_SaveTime.Checked Then
            AppSettingsFile.SetSetting("DateTimePickerChangedAfterDate", DateTimePickerChangedAfterDate.Value.ToString())
        End If
    End Sub

    Private Sub RadioButton_AppendToDir_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton_AppendToDir.CheckedChanged
        AppSettingsFile.SetSetting("RadioButton_AppendToDir", RadioButton_AppendToDir.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub RadioButton_AppendToFilename_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton_AppendToFilename.CheckedChanged
        AppSettingsFile.SetSetting("RadioButton_AppendToFilename", RadioButton_AppendToFilename.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub TextBoxFrom_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFrom.TextChanged
        AppSettingsFile.SetSetting("TextBoxFrom", TextBoxFrom.Text)
        If Not AppSettingsFile.IsLoading() Then
            InitiateNewScan()
        End If
    End Sub

    ''' <summary>
    ''' Choosing binary comparison disables the date controls, since only date mode uses them.
    ''' </summary>
    Private Sub RadioButton_CompareBinary_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton_CompareBinary.CheckedChanged
        AppSettingsFile.SetSetting("RadioButton_CompareBinary", RadioButton_CompareBinary.Checked)
        setCompareStatus()
    End Sub

    Private Sub RadioButton_CompareDateTimeSize_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton_CompareDateTimeSize.CheckedChanged
        AppSettingsFile.SetSetting("RadioButton_CompareDateTimeSize", RadioButton_CompareDateTimeSize.Checked)
        setCompareStatus()
    End Sub

    Private Sub OpenDestinationFolder_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenDestinationFolder_Button.Click
        ' In folder mode the preview is an existing folder after a run and is opened; otherwise
        ' the base destination is used. The quotes keep paths with spaces as one argument.
        If My.Computer.FileSystem.DirectoryExists(LabelToDirExample.Text) Then
            Process.Start("explorer.exe", """" & LabelToDirExample.Text & """")
        ElseIf My.Computer.FileSystem.DirectoryExists(TextBoxTo.Text) Then
            Process.Start("explorer.exe", """" & TextBoxTo.Text & """")
        End If
    End Sub

    Private Sub RadioButtonOverWriteDestination_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonOverWriteDestination.CheckedChanged
        AppSettingsFile.SetSetting("RadioButtonOverWriteDestination", RadioButtonOverWriteDestination.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub RadioButtonAppendNumberToDestination_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonAppendNumberToDestination.CheckedChanged
        AppSettingsFile.SetSetting("RadioButtonAppendNumberToDestination", RadioButtonAppendNumberToDestination.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    Private Sub RadioButton_SkipFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton_SkipFile.CheckedChanged
        AppSettingsFile.SetSetting("RadioButton_SkipFile", RadioButton_SkipFile.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    ''' <summary>
    ''' Reformats the limit with thousands separators: 1234567 becomes 1,234,567, using the
    ''' current culture's separator. A cleared box stays empty, which means no limit; anything
    ''' else unparsable becomes 0. The stored setting is the plain number.
    ''' </summary>
    Private Sub TextBox_SkipIfFileIsLargerThan_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox_SkipIfFileIsLargerThan.TextChanged
        If Me.TextBox_SkipIfFileIsLargerThan.Text = String.Empty Then
            AppSettingsFile.SetSetting("TextBox_SkipIfFileIsLargerThan", String.Empty)
            Exit Sub
        End If

        Dim intLimitNumber As Long = 0

        Try
            intLimitNumber = Int64.Parse(Me.TextBox_SkipIfFileIsLargerThan.Text, Globalization.NumberStyles.Number)
        Catch exc As Exception
            ' Just leave it at zero.
        End Try
        ' Formats with no decimals and with grouping, then stores the plain number. The caret is
        ' moved to the end so typing continues after the inserted separators.
        Me.TextBox_SkipIfFileIsLargerThan.Text = FormatNumber(intLimitNumber, 0, TriState.False, TriState.False, TriState.True)
        AppSettingsFile.SetSetting("TextBox_SkipIfFileIsLargerThan", intLimitNumber)
        Me.TextBox_SkipIfFileIsLargerThan.SelectionStart = Me.TextBox_SkipIfFileIsLargerThan.Text.Length
    End Sub

    Private Sub RadioButton_AppendToZIP_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton_AppendToZIP.CheckedChanged
        AppSettingsFile.SetSetting("RadioButton_AppendToZIP", RadioButton_AppendToZIP.Checked)
        AddDateTimeRelatedToDestination()
    End Sub

    ''' <summary>
    ''' GetValue returns Nothing when the key itself does not exist, in which case the default is
    ''' not used, so that case is mapped to an empty string.
    ''' </summary>
    Public Function getHKEYValueString(ByVal stringKey As String) As String
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\AlviLix\CopyChangedFiles", stringKey, String.Empty) Is Nothing Then
            Return String.Empty
        Else
            Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\AlviLix\CopyChangedFiles", stringKey, String.Empty)
        End If
    End Function

    Public Sub setHKEYValueString(ByVal stringKey As String, ByVal stringValue As String)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\AlviLix\CopyChangedFiles", stringKey, stringValue, RegistryValueKind.String)
    End Sub

    Private Sub UpdateFormTitleToReflectSavedFilename(ByVal strTitleToBeAdded As String)
        Me.Text = "Title: " & String.Format("Copy Changed Files Vers. {0}", My.Application.Info.Version.ToString) & " - " & strTitleToBeAdded
    End Sub

    ''' <summary>
    ''' Compares the program name of every process with this one's, excluding this process by Id.
    ''' ProgramName handles processes hosted by the runtime, and a process that cannot be read
    ''' yields an empty name that matches nothing.
    ''' </summary>
    Private Function ApplicationAlreadyRunning() As Boolean
        ' Retrieve all running processes.
        Dim allProc() As System.Diagnostics.Process =
            System.Diagnostics.Process.GetProcesses()

        For Each instance As Process In allProc
            If Process.GetCurrentProcess().ProcessName = ProgramName(instance) And
            Not (Process.GetCurrentProcess().Id = instance.Id) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Mono names its own process after the program but another one after the runtime
    ''' (mono-sgen); that process's command line names the program it runs. Mono also reads a
    ''' name only when asked, so a process that ended since GetProcesses has none.
    ''' </summary>
    Private Function ProgramName(ByVal instance As Process) As String
        Try
            Dim strCommandLine As String = "/proc/" & instance.Id & "/cmdline"
            If instance.ProcessName.StartsWith("mono") AndAlso File.Exists(strCommandLine) Then
                ' The file holds the process's arguments separated by NUL characters; the first
                ' one ending in ".exe" gives the program name.
                For Each strArgument As String In File.ReadAllText(strCommandLine).Split(ControlChars.NullChar)
                    If strArgument.EndsWith(".exe") Then Return Path.GetFileNameWithoutExtension(strArgument)
                Next
            End If
            Return instance.ProcessName
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Sub CheckBox_SaveLogFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox_SaveLogFile.CheckedChanged
        AppSettingsFile.SetSetting("CheckBox_SaveLogFile", CheckBox_SaveLogFile.Checked)
    End Sub

    Private Sub CheckBox_TestRun_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox_TestRun.CheckedChanged
        AppSettingsFile.SetSetting("CheckBox_TestRun", CheckBox_TestRun.Checked)
    End Sub

    Private Sub Button_OpenLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OpenLogFile.Click
        ' Opens the session log written by AddLogItem.
        Process.Start("explorer.exe", """" & Path.GetTempPath & "logitems.txt" & """")
    End Sub

    ''' <summary>
    ''' Example: C:\a\b.txt becomes \\?\C:\a\b.txt, and \\srv\share\b.txt becomes
    ''' \\?\UNC\srv\share\b.txt. The prefix turns off path normalisation, so the input must be a
    ''' full path.
    ''' </summary>
    Private Function ExtendedPathAndUNCsahre(ByVal MalformedPath As String) As String
        ' To deal with paths larger than 255 characters I prefix it with either \\?\ or if it's a UNCpath as \\?\UNC\
        If MalformedPath.StartsWith("\\") Then
            Return "\\?\UNC\" & MalformedPath.Substring(2, MalformedPath.Length - 2)
        Else
            Return "\\?\" & MalformedPath
        End If
    End Function

    ''' <summary>
    ''' Toggles the stored flag and refreshes the menu check mark. The flag decides in FormClosing
    ''' whether changed settings are saved without asking.
    ''' </summary>
    Private Sub AutoSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoSaveToolStripMenuItem.Click
        If AppSettingsFile.GetSetting("AutoSave") = "True" Then
            AppSettingsFile.SetSetting("AutoSave", False)
        Else
            AppSettingsFile.SetSetting("AutoSave", True)
        End If
        UpdateIcon()
    End Sub

    ''' <summary>
    ''' The check-mark image is the only visual sign of the auto-save state.
    ''' </summary>
    Private Sub UpdateIcon()
        If AppSettingsFile.GetSetting("AutoSave") = "True" Then
            Me.AutoSaveToolStripMenuItem.Image = My.Resources.CheckBox_Icon1
        Else
            Me.AutoSaveToolStripMenuItem.Image = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Raised during z.Save for an entry that cannot be written. The failure is logged, the error
    ''' flag is set, and the entry is skipped so the rest of the archive is still saved.
    ''' </summary>
    Private Sub z_ZipError(ByVal sender As Object, ByVal e As ZipErrorEventArgs)
        blErrorOccured = True
        AddLogItem(Date.Now.ToShortDateString() & ": Error zipping " + e.CurrentEntry.FileName + " error: " + e.Exception.ToString)
        e.CurrentEntry.ZipErrorAction = ZipErrorAction.Skip
    End Sub
End Class
