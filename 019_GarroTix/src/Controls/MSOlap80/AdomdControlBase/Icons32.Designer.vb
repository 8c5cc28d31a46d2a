Namespace Controls.MSOlap80.AdomdControlBase

    Friend Class Icons32

        Friend Const ICON_RESOURCE_SELECT_MEMBERS As String = "Select.Members.ico"
    End Class
End Namespace
