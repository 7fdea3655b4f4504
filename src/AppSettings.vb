''' <summary>
''' A settings file (*.csf): plain text, one Name=Value line per setting. Values are kept as
''' text; Booleans read back as "True" or "False".
''' </summary>
Public Class AppSettings
    Private dicSettings As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private strSettingsFilepath As String = String.Empty
    Private blIsLoading As Boolean = True
    Private blIsChanged As Boolean = False

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A missing file gives an empty set of settings that SaveSettings writes to that path.
    ''' </summary>
    Public Sub New(ByVal strFilepath As String)
        LoadSettingsFromFilepath(strFilepath)
    End Sub

    Public Sub LoadSettingsFromFilepath(ByVal strFilepath As String)
        strSettingsFilepath = strFilepath
        dicSettings.Clear()
        If My.Computer.FileSystem.FileExists(strFilepath) Then
            For Each strLine As String In IO.File.ReadAllLines(strFilepath)
                Dim intSplit As Integer = strLine.IndexOf("="c)
                If intSplit > 0 Then dicSettings(strLine.Substring(0, intSplit).Trim()) = strLine.Substring(intSplit + 1)
            Next
        End If
        blIsChanged = False
    End Sub

    Public Function SettingsFilepath() As String
        Return strSettingsFilepath
    End Function

    Public Function GetSetting(ByVal strName As String) As String
        If dicSettings.ContainsKey(strName) Then Return dicSettings(strName)
        Return String.Empty
    End Function

    ''' <summary>
    ''' A value that differs from the stored one marks the settings changed, except while they
    ''' load into the form.
    ''' </summary>
    Public Sub SetSetting(ByVal strName As String, ByVal objValue As Object)
        Dim strValue As String = CStr(objValue)
        If Not blIsLoading AndAlso GetSetting(strName) <> strValue Then blIsChanged = True
        dicSettings(strName) = strValue
    End Sub

    Public Sub SetLoading(ByVal blLoading As Boolean)
        blIsLoading = blLoading
    End Sub

    Public Function IsLoading() As Boolean
        Return blIsLoading
    End Function

    Public Function IsChanged() As Boolean
        Return blIsChanged
    End Function

    Public Sub SaveSettings()
        If strSettingsFilepath = String.Empty Then Exit Sub
        Dim lstLines As List(Of String) = New List(Of String)
        For Each kvp As KeyValuePair(Of String, String) In dicSettings
            lstLines.Add(kvp.Key & "=" & kvp.Value)
        Next
        IO.File.WriteAllLines(strSettingsFilepath, lstLines)
        blIsChanged = False
    End Sub

    Public Sub SaveSettingsAs(ByVal strFilepath As String)
        strSettingsFilepath = strFilepath
        SaveSettings()
    End Sub
End Class
