' My.Resources of CYRINO.ErrorHandler: the three message images (blank placeholders in Resources\).
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CYRINO.ErrorHandler.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property explorer_exe_Ico52_ico_Ico1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("explorer_exe_Ico52_ico_Ico1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property explorer_exe_Ico64_ico_Ico1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("explorer_exe_Ico64_ico_Ico1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property netplwiz_dll_Ico8_ico_Ico1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("netplwiz_dll_Ico8_ico_Ico1"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
