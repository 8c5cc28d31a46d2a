' Creates or edits a local calculated set, following the same pattern as the member editor but
' without a parent box, so the form shows only the set name and the MDX set expression. The first
' successful Save on a blank dialog creates a set and registers it through the hierarchy. After
' that, or when the dialog was opened on an existing set, Save sends the changes through
' EditLocalCalculatedSet instead.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Creates a local calculated set on a hierarchy (name and MDX set expression), or edits one.
    ''' The set is registered through the hierarchy.
    ''' </summary>
    Public Class DialogCalculatedSetEditor
        Inherits DialogDefinitionEditorBase

        Private mvarHeirarchy As Heirarchy
        Private mvarLocalCalculatedSet As LocalCalculatedSet

        Public Sub New(ByRef MyHeirarchy As Heirarchy)
            Me.New(MyHeirarchy, "", "")
        End Sub

        Public Sub New(ByRef MyHeirarchy As Heirarchy, ByVal MyName As String, ByVal MyExpression As String)
            ' False hides the parent label and box; the expression box stays visible, so an empty
            ' expression is rejected before Save runs.
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_SET, False, True)
            mvarHeirarchy = MyHeirarchy
            Prepare(MyName, MyExpression)
        End Sub

        Public Sub New(ByRef MyLocalCalculatedSet As LocalCalculatedSet)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_SET, False, True)
            mvarLocalCalculatedSet = MyLocalCalculatedSet
            mvarHeirarchy = MyLocalCalculatedSet.Heirarchy
            Prepare(MyLocalCalculatedSet.Name, MyLocalCalculatedSet.Expression)
        End Sub

        Private Sub Prepare(ByVal MyName As String, ByVal MyExpression As String)
            Try
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CALCULATED_SET_EDITOR_CAPTION
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CALCULATED_SET_EDITOR_TITLE
                ' Only the name label is relabelled, because the parent label stays hidden.
                LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_SET_NAME
            Catch ex As Exception
            End Try
            txtItemName.Text = MyName
            txtExpression.Text = MyExpression
        End Sub

        ''' <summary>The set created or edited; Nothing until the dialog is accepted.</summary>
        Public ReadOnly Property LocalCalculatedSet() As LocalCalculatedSet
            Get
                Return mvarLocalCalculatedSet
            End Get
        End Property

        Protected Overrides Function Save() As Boolean
            If mvarHeirarchy Is Nothing Then Return False
            Dim name As String = txtItemName.Text.Trim
            If mvarLocalCalculatedSet Is Nothing Then
                Dim item As New LocalCalculatedSet(mvarHeirarchy)
                item.Name = name
                ' Unlike calculated members, the unique name is only the bracketed name with no
                ' hierarchy prefix; for example, Top becomes [Top].
                item.UniqueName = "[" & name & "]"
                item.Expression = txtExpression.Text
                item.IsItDesignerLocalObject = IsItDesignerCall
                ' The set is kept only once the hierarchy accepts it; a False result leaves the
                ' dialog open in create mode.
                If Not mvarHeirarchy.CreateLocalCalculatedSet(item) Then Return False
                mvarLocalCalculatedSet = item
                Return True
            End If
            Return mvarHeirarchy.EditLocalCalculatedSet(mvarLocalCalculatedSet, name, txtExpression.Text)
        End Function

    End Class
End Namespace
