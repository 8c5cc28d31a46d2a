' Creates or edits an MDX inner query held by an inner query group, with the name in the name box
' and the query text in the expression box. Save has three outcomes. A query passed to the
' constructor is edited; a new name already in the group replaces that query and sets
' InnerQueryReplaced; otherwise a new query is built and registered with CreateInnerQuery.
' MdxCommand reads and writes the expression box directly, so callers can preset or read the query
' text.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Creates an inner query (name and MDX query) in an inner query group, or edits one. A new
    ''' query whose name the cube already holds replaces that query (InnerQueryReplaced).
    ''' </summary>
    Public Class DialogInnerQueryEditor
        Inherits DialogDefinitionEditorBase

        Private mvarCPInnerQueryGroup As CPInnerQueryGroup
        Private mvarCPInnerQuery As CPInnerQuery
        Private mvarInnerQueryReplaced As Boolean

        Public Sub New(ByRef MyCPInnerQueryGroup As CPInnerQueryGroup)
            ' There is no parent box, and the expression box holds the whole query.
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_EDITOR, False, True)
            mvarCPInnerQueryGroup = MyCPInnerQueryGroup
            Prepare()
        End Sub

        Public Sub New(ByRef MyCPInnerQuery As CPInnerQuery)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_EDITOR, False, True)
            mvarCPInnerQuery = MyCPInnerQuery
            mvarCPInnerQueryGroup = MyCPInnerQuery.CPInnerQueryGroup
            Prepare()
            ' The boxes are filled after Prepare here, since this Prepare only sets captions.
            txtItemName.Text = MyCPInnerQuery.Name
            txtExpression.Text = MyCPInnerQuery.MdxCommand
        End Sub

        Private Sub Prepare()
            Try
                Me.Text = My.Resources.CubePlayerLocalization.Z00002_INNER_QUERIES
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z00018_IQ
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' There is no backing field, so the value is whatever the box holds at that moment,
        ''' including edits that are not yet saved.
        ''' </summary>
        Public Property MdxCommand() As String
            Get
                Return txtExpression.Text
            End Get
            Set(ByVal value As String)
                txtExpression.Text = value
            End Set
        End Property

        Public ReadOnly Property CPInnerQueryGroup() As CPInnerQueryGroup
            Get
                Return mvarCPInnerQueryGroup
            End Get
        End Property

        ''' <summary>The query created, replaced or edited; Nothing until the dialog is accepted.</summary>
        Public ReadOnly Property CPInnerQuery() As CPInnerQuery
            Get
                Return mvarCPInnerQuery
            End Get
        End Property

        ''' <summary>True when accepting replaced an existing query of the same name.</summary>
        Public ReadOnly Property InnerQueryReplaced() As Boolean
            Get
                Return mvarInnerQueryReplaced
            End Get
        End Property

        Protected Overrides Function Save() As Boolean
            If mvarCPInnerQueryGroup Is Nothing Then Return False
            Dim name As String = txtItemName.Text.Trim
            ' Edit mode is checked first, so giving an edited query another query's name goes to
            ' EditInnerQuery and never triggers a replace.
            If mvarCPInnerQuery IsNot Nothing Then Return mvarCPInnerQueryGroup.EditInnerQuery(mvarCPInnerQuery, name, txtExpression.Text)
            ' Example: if the group holds Q1 and a new query is also named Q1, ReplaceInnerQuery's
            ' result becomes CPInnerQuery; a Nothing result makes both Save and InnerQueryReplaced
            ' False.
            If mvarCPInnerQueryGroup.IsInnerQueryPresent(name) Then
                mvarCPInnerQuery = mvarCPInnerQueryGroup.ReplaceInnerQuery(name, txtExpression.Text)
                mvarInnerQueryReplaced = mvarCPInnerQuery IsNot Nothing
                Return mvarInnerQueryReplaced
            End If
            Dim item As New CPInnerQuery(mvarCPInnerQueryGroup)
            item.Name = name
            item.MdxCommand = txtExpression.Text
            ' Only a brand-new query gets the designer flag here; the replace path does not set
            ' it.
            item.IsItDesignerLocalObject = IsItDesignerCall
            If Not mvarCPInnerQueryGroup.CreateInnerQuery(item) Then Return False
            mvarCPInnerQuery = item
            Return True
        End Function

    End Class
End Namespace
