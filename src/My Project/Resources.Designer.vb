Namespace My.Resources

    ''' <summary>
    ''' The strongly typed resources of My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CopyChangedFiles.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The check mark shown on File > AutoSave while it is on.
        ''' </summary>
        Friend ReadOnly Property CheckBox_Icon1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CheckBox_Icon1"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
