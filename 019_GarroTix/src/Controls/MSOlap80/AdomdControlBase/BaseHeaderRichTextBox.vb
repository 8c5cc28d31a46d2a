' Rich-text version of the header panel, with the same default flags and Recalculate steps, but
' MdxQueryEditor is the control stretched over mvarPanelRect, and a Tooltips object is tied to
' that editor's window handle when the control is built.
Imports GarroTix.Common
Namespace Controls.MSOlap80.AdomdControlBase
Public Class BaseHeaderRichTextBox

    Protected mvarTooltip As GarroTix.Common.Tooltips
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mvarShowHeaders = True
        mvarShowTooltip = True
        mvarShowMenu = True

        ' This must come after InitializeComponent so MdxQueryEditor already exists, and reading
        ' Handle creates the editor's window handle if it has none yet.
        mvarTooltip = New GarroTix.Common.Tooltips(Me.MdxQueryEditor.Handle.ToInt32, "", False)

    End Sub

#End Region

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        If Not Me.MdxQueryEditor Is Nothing Then

            Dim MyPoint As New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
            Dim MySize As New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)

            Me.MdxQueryEditor.Location = MyPoint
            Me.MdxQueryEditor.Size = MySize
        End If
    End Sub
End Class
End Namespace
