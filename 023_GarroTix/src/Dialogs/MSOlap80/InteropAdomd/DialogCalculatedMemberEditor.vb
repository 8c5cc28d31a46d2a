' Creates or edits a local calculated member whose parent is given by unique name in the parent
' box. The constructors fill the boxes: when no parent is given, the hierarchy's Member is used,
' and the set constructor wraps a calculated set's expression in AGGREGATE so the member totals
' the set. On accept, Save resolves the parent text through the hierarchy's cube and builds a
' unique name from the hierarchy's. It then either registers a new member or passes the changes to
' EditLocalCalculatedMember. It creates or edits depending only on whether
' mvarLocalCalculatedMember is Nothing.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Creates a local calculated member on a hierarchy (name, parent member unique name, MDX
    ''' expression), or edits one. The member is registered through the hierarchy.
    ''' </summary>
    Public Class DialogCalculatedMemberEditor
        Inherits DialogDefinitionEditorBase

        Private mvarHeirarchy As Heirarchy
        Private mvarLocalCalculatedMember As LocalCalculatedMember

        Public Sub New(ByRef MyHeirarchy As Heirarchy)
            Me.New(MyHeirarchy, Nothing, "", "")
        End Sub

        Public Sub New(ByRef MyHeirarchy As Heirarchy, ByVal MyName As String, ByVal MyExpression As String)
            Me.New(MyHeirarchy, Nothing, MyName, MyExpression)
        End Sub

        Public Sub New(ByRef MyHeirarchy As Heirarchy, ByVal MyParentMember As Member, ByVal MyName As String, ByVal MyExpression As String)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_MEMBER, True, True)
            mvarHeirarchy = MyHeirarchy
            ' This is a default parent, so the box shows something whenever the hierarchy has a
            ' Member; a Nothing hierarchy leaves it blank, and Save then returns False.
            If MyParentMember Is Nothing AndAlso MyHeirarchy IsNot Nothing Then MyParentMember = MyHeirarchy.Member
            Prepare(MyName, MyParentMember, MyExpression)
        End Sub

        ''' <summary>A new member that aggregates the given local calculated set.</summary>
        Public Sub New(ByRef MySet As LocalCalculatedSet)
            ' Example: a set named Top with expression [A].[x],[A].[y] gives a member named Top
            ' with expression AGGREGATE({[A].[x],[A].[y]}) on the set's own hierarchy; a Nothing
            ' set throws.
            Me.New(MySet.Heirarchy, Nothing, MySet.Name, "AGGREGATE({" & MySet.Expression & "})")
        End Sub

        Public Sub New(ByRef MyLocalCalculatedMember As LocalCalculatedMember)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_MEMBER, True, True)
            mvarLocalCalculatedMember = MyLocalCalculatedMember
            ' Save reports the edits through this hierarchy, so it must be the one that holds the
            ' member.
            mvarHeirarchy = MyLocalCalculatedMember.Heirarchy
            Prepare(MyLocalCalculatedMember.Name, MyLocalCalculatedMember.ParentMember, MyLocalCalculatedMember.Expression)
        End Sub

        Private Sub Prepare(ByVal MyName As String, ByVal MyParentMember As Member, ByVal MyExpression As String)
            Try
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CALCULATED_MEMBER_EDITOR_CAPTION
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CALCULATED_MEMBER_EDITOR_TITLE
                LabelParent.Text = My.Resources.CubePlayerLocalization.ELEMENT_PARENT_MEMBER
            Catch ex As Exception
            End Try
            txtItemName.Text = MyName
            ' Only the unique name is shown; Save turns the text back into a Member, so what the
            ' user types must be a unique name the cube can resolve.
            If MyParentMember IsNot Nothing Then txtParent.Text = MyParentMember.UniqueName
            txtExpression.Text = MyExpression
        End Sub

        ''' <summary>The member created or edited; Nothing until the dialog is accepted.</summary>
        Public ReadOnly Property LocalCalculatedMember() As LocalCalculatedMember
            Get
                Return mvarLocalCalculatedMember
            End Get
        End Property

        Protected Overrides Function Save() As Boolean
            If mvarHeirarchy Is Nothing Then Return False
            Dim parent As Member = Nothing
            ' The text is looked up only when it is non-blank and the hierarchy has a cube. An
            ' unresolved or blank parent falls back to the hierarchy's Member, and if that is
            ' Nothing too, the save fails and the dialog stays open.
            If txtParent.Text.Trim <> "" AndAlso mvarHeirarchy.Cube IsNot Nothing Then parent = mvarHeirarchy.Cube.MemberFromUniqueName(txtParent.Text.Trim)
            If parent Is Nothing Then parent = mvarHeirarchy.Member
            If parent Is Nothing Then Return False
            Dim name As String = txtItemName.Text.Trim
            If mvarLocalCalculatedMember Is Nothing Then
                Dim item As New LocalCalculatedMember(parent)
                item.Name = name
                ' Example: hierarchy [Product].[Category] and name Bikes give
                ' [Product].[Category].[Bikes].
                item.UniqueName = mvarHeirarchy.UniqueName & ".[" & name & "]"
                item.Expression = txtExpression.Text
                item.IsItDesignerLocalObject = IsItDesignerCall
                ' The member is kept only after the hierarchy accepts it, so a refused member
                ' leaves the dialog in create mode.
                If Not mvarHeirarchy.CreateLocalCalculatedMember(item) Then Return False
                mvarLocalCalculatedMember = item
                Return True
            End If
            ' In edit mode no unique name is built here; the hierarchy receives the resolved
            ' parent, the trimmed name and the expression.
            Return mvarHeirarchy.EditLocalCalculatedMember(mvarLocalCalculatedMember, parent, name, txtExpression.Text)
        End Function

    End Class
End Namespace
