Imports System.Reflection

''' <summary>
''' Lives in the AppDomain that runs CopyChangedFiles.exe, so the program starts through its own
''' Main as the entry assembly. The tests reach its open windows by name or caption, and act on
''' them on the window's own thread.
''' </summary>
Public Class AppDriver
    Inherits MarshalByRefObject

    Private Const RegistryKey As String = "HKEY_CURRENT_USER\Software\AlviLix\CopyChangedFiles"
    Private Const AllInstance As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' True once the program's Main has returned.
    ''' </summary>
    Public Function Ended() As Boolean
        Return AppDomain.CurrentDomain.GetData("ended") IsNot Nothing
    End Function

    Public Function GetRegistry(ByVal strName As String) As String
        Return CStr(My.Computer.Registry.GetValue(RegistryKey, strName, Nothing))
    End Function

    ''' <summary>
    ''' Nothing removes the value.
    ''' </summary>
    Public Sub SetRegistry(ByVal strName As String, ByVal strValue As String)
        My.Computer.Registry.SetValue(RegistryKey, strName, If(strValue, String.Empty))
        If strValue Is Nothing Then
            Using key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\AlviLix\CopyChangedFiles", True)
                key.DeleteValue(strName, False)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' An open window whose Name or caption is given.
    ''' </summary>
    Private Function OpenForm(ByVal strNameOrCaption As String) As Form
        For Each f As Form In Application.OpenForms
            If f.Name = strNameOrCaption OrElse f.Text = strNameOrCaption Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' False for Nothing, or for a window whose handle is gone.
    ''' </summary>
    Private Function IsShown(ByVal f As Form) As Boolean
        Try
            Return f IsNot Nothing AndAlso CBool(f.Invoke(New Func(Of Boolean)(Function() f.Visible)))
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Shown(ByVal strNameOrCaption As String) As Boolean
        Return IsShown(OpenForm(strNameOrCaption))
    End Function

    ''' <summary>
    ''' "Form.Member" or a member of the main form; a form's own name stands for the form.
    ''' </summary>
    Private Function Find(ByVal strPath As String, ByRef owner As Form) As Object
        Dim parts() As String = strPath.Split("."c)
        owner = OpenForm(If(parts.Length > 1, parts(0), "CopyChangedFilesMainForm"))
        If owner Is Nothing Then owner = OpenForm(strPath) : Return owner
        If owner.Name = strPath Then Return owner
        Return owner.GetType().GetProperty(parts(parts.Length - 1), AllInstance).GetValue(owner, Nothing)
    End Function

    Private Function OnWindow(ByVal strPath As String, ByVal action As Func(Of Object, Object)) As Object
        Dim owner As Form = Nothing
        Dim target As Object = Find(strPath, owner)
        Return owner.Invoke(New Func(Of Object)(Function() action(target)))
    End Function

    ''' <summary>
    ''' The property as text, "" for Nothing.
    ''' </summary>
    Public Function Read(ByVal strPath As String, ByVal strProperty As String) As String
        Dim value As Object = OnWindow(strPath, Function(t) CallByName(t, strProperty, CallType.Get))
        Return If(value Is Nothing, String.Empty, value.ToString())
    End Function

    Public Sub SetValue(ByVal strPath As String, ByVal strProperty As String, ByVal value As Object)
        OnWindow(strPath, Function(t) CallByName(t, strProperty, CallType.Let, value))
    End Sub

    ''' <summary>
    ''' Clicks a button or menu item without waiting for what it opens.
    ''' </summary>
    Public Sub Click(ByVal strPath As String)
        Dim owner As Form = Nothing
        Dim target As Object = Find(strPath, owner)
        owner.BeginInvoke(New Action(Sub() CallByName(target, "PerformClick", CallType.Method)))
    End Sub

    ''' <summary>
    ''' A dialog loses its handle only after its modal loop has ended; a click handled inside
    ''' that loop, such as Exit, would end the loop instead of the program.
    ''' </summary>
    Private Sub WaitForHandleGone(ByVal f As Form)
        For intTry As Integer = 1 To 100
            If Not f.IsHandleCreated Then Exit Sub
            Threading.Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>
    ''' The text of the message box with this caption, Nothing while there is none.
    ''' </summary>
    Public Function Message(ByVal strCaption As String) As String
        Dim f As Form = OpenForm(strCaption)
        If Not IsShown(f) Then Return Nothing
        Return CStr(f.GetType().GetField("msgbox_text", AllInstance).GetValue(f))
    End Function

    ''' <summary>
    ''' Clicks a button of a message box or dialog and waits until it has closed.
    ''' </summary>
    Public Sub Answer(ByVal strCaption As String, ByVal strButton As String)
        Dim f As Form = OpenForm(strCaption)
        f.BeginInvoke(New Action(Sub()
                                     For Each c As Control In f.Controls
                                         If c.Text.Replace("&", "") = strButton Then CType(c, Button).PerformClick()
                                     Next
                                 End Sub))
        WaitForHandleGone(f)
    End Sub

    Private Function DialogWindow(ByVal dialog As Object) As Form
        Return CType(GetType(CommonDialog).GetField("form", AllInstance).GetValue(dialog), Form)
    End Function

    Public Function DialogShown(ByVal strDialog As String) As Boolean
        Return IsShown(DialogWindow(Find(strDialog, Nothing)))
    End Function

    ''' <summary>
    ''' Types the file name into an open file dialog and clicks its Open or Save button; a folder
    ''' dialog gets its SelectedPath set and closes with OK. Waits until it has closed.
    ''' </summary>
    Public Sub AnswerDialog(ByVal strDialog As String, ByVal strValue As String)
        Dim dialog As Object = Find(strDialog, Nothing)
        Dim f As Form = DialogWindow(dialog)
        f.Invoke(New Action(Sub()
                                If TypeOf dialog Is FileDialog Then
                                    CType(GetType(FileDialog).GetField("fileNameComboBox", AllInstance).GetValue(dialog), ComboBox).Text = strValue
                                    CType(GetType(FileDialog).GetField("openSaveButton", AllInstance).GetValue(dialog), Button).PerformClick()
                                Else
                                    CType(dialog, FolderBrowserDialog).SelectedPath = strValue
                                    f.DialogResult = DialogResult.OK
                                End If
                            End Sub))
        WaitForHandleGone(f)
    End Sub
End Class
