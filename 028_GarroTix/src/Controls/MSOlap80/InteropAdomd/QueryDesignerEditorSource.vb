' Shows MDX read-only for the query designer. It keeps the designer passed to its constructor and
' exposes the editor's text as MdxCommand.
Imports GarroTix.Connectors.MSOlap80

Namespace Controls.MSOlap80.InteropAdomd
  Partial Public Class QueryDesignerEditorSource
    Inherits AdomdControlBase.QueryEditorSource

    Private mvarQueryDesigner As AdomdInterop.Solutions.QueryDesigner

    Public Sub New(ByRef MyQueryDesigner As AdomdInterop.Solutions.QueryDesigner)
      MyBase.New()
      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call
      mvarQueryDesigner = MyQueryDesigner
      Me.MdxQueryEditor.IsReadOnly = True
    End Sub

    Public ReadOnly Property QueryDesigner() As AdomdInterop.Solutions.QueryDesigner
      Get
        Return mvarQueryDesigner
      End Get
    End Property

    Public Overrides Property MdxCommand() As String
      Get
        Return Me.MdxQueryEditor.Text
      End Get
      Set(ByVal Value As String)
        ' Clearing first makes the text pass through empty before Value is set, even when Value
        ' matches the current text.
        Me.MdxQueryEditor.Text = ""
        Me.MdxQueryEditor.Text = Value
      End Set
    End Property

  End Class

End Namespace
