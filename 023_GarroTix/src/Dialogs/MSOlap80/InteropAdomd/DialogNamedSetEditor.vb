Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Creates a named set in a named set group (name, the dimensions it spans as comma-separated
    ''' unique names, MDX set expression), or edits one. The group registers the set.
    ''' </summary>
    Public Class DialogNamedSetEditor
        Inherits DialogDefinitionEditorBase

        Private mvarNamedSetGroup As NamedSetGroup
        Private mvarNamedSet As NamedSet

        Public Sub New(ByRef MyNamedSetGroup As NamedSetGroup)
            Me.New(MyNamedSetGroup, "", "", "")
        End Sub

        Public Sub New(ByRef MyNamedSetGroup As NamedSetGroup, ByVal MyExpression As String)
            Me.New(MyNamedSetGroup, "", "", MyExpression)
        End Sub

        Public Sub New(ByRef MyNamedSetGroup As NamedSetGroup, ByVal MyName As String, ByVal MyDimensions As String, ByVal MyExpression As String)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_NAMED_SET, True, True)
            mvarNamedSetGroup = MyNamedSetGroup
            Prepare(MyName, MyDimensions, MyExpression)
        End Sub

        Public Sub New(ByRef MyNamedSet As NamedSet)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_NAMED_SET, True, True)
            mvarNamedSet = MyNamedSet
            mvarNamedSetGroup = MyNamedSet.NamedSetGroup
            Prepare(MyNamedSet.Name, MyNamedSet.SetDimensions, MyNamedSet.SetExpression)
        End Sub

        Private Sub Prepare(ByVal MyName As String, ByVal MyDimensions As String, ByVal MyExpression As String)
            Try
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_EDITOR_CAPTION
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_EDITOR_TITLE
                LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_SET_NAME
                LabelParent.Text = My.Resources.CubePlayerLocalization.ELEMENT_SET_DIMENSIONS
            Catch ex As Exception
            End Try
            txtItemName.Text = MyName
            txtParent.Text = MyDimensions
            txtExpression.Text = MyExpression
        End Sub

        ''' <summary>The named set created or edited; Nothing until the dialog is accepted.</summary>
        Public ReadOnly Property NamedSet() As NamedSet
            Get
                Return mvarNamedSet
            End Get
        End Property

        Protected Overrides Function Save() As Boolean
            If mvarNamedSetGroup Is Nothing Then Return False
            Dim name As String = txtItemName.Text.Trim
            If mvarNamedSet Is Nothing Then
                Dim item As New NamedSet(mvarNamedSetGroup)
                item.Name = name
                item.UniqueName = "[" & name & "]"
                item.SetDimensions = txtParent.Text.Trim
                item.SetExpression = txtExpression.Text
                item.IsItDesignerLocalObject = IsItDesignerCall
                ' A set made here is the user's own: the designer edits, deletes and exports sets of this
                ' scope, and its queries declare them (WITH SET).
                item.SetScope = NamedSetScopeType.LocalCalculated
                If Not mvarNamedSetGroup.CreateNamedSet(item) Then Return False
                mvarNamedSet = item
                Return True
            End If
            Return mvarNamedSetGroup.EditNamedSet(mvarNamedSet, name, txtExpression.Text, txtParent.Text.Trim)
        End Function

    End Class
End Namespace
