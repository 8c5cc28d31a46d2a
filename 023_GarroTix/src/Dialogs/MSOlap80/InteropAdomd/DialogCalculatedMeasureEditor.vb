' Opens in one of two modes, chosen by the constructor. Given a measure group, the boxes start
' blank or prefilled, and Save asks the group to create a measure. Given an existing measure, its
' name, format string and expression are loaded, and Save asks its owning group to edit it. Save
' picks its branch only by whether mvarMeasure is still Nothing, so once a create succeeds, a
' later accept on the same dialog edits that measure instead.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Creates a calculated measure in a measure group (name, format string, MDX expression), or
    ''' edits one. The group creates and registers the measure.
    ''' </summary>
    Public Class DialogCalculatedMeasureEditor
        Inherits DialogDefinitionEditorBase

        Private mvarMeasureGroup As CPMeasureGroup
        ''' <summary>
        ''' Nothing in create mode until Save succeeds; setting it is what moves Save from
        ''' CreateMeasure to EditMeasure.
        ''' </summary>
        Private mvarMeasure As Measure

        Public Sub New(ByRef MyMeasureGroup As CPMeasureGroup)
            Me.New(MyMeasureGroup, "", "")
        End Sub

        Public Sub New(ByRef MyMeasureGroup As CPMeasureGroup, ByVal MyName As String, ByVal MyExpression As String)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_MEASURES, True, True)
            mvarMeasureGroup = MyMeasureGroup
            Prepare(MyName, "", MyExpression)
        End Sub

        Public Sub New(ByRef MyMeasure As Measure)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CALCULATED_MEASURES, True, True)
            mvarMeasure = MyMeasure
            ' The owning group is read from the measure so that Save can call EditMeasure on it; a
            ' Nothing measure throws here.
            mvarMeasureGroup = MyMeasure.MeasureGroup
            Prepare(MyMeasure.Name, MyMeasure.FormatString, MyMeasure.MemberExpression)
        End Sub

        Private Sub Prepare(ByVal MyName As String, ByVal MyFormatString As String, ByVal MyExpression As String)
            Try
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CALCULATED_MEASURE_EDITOR_CAPTION
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CALCULATED_MEASURE_EDITOR_TITLE
                ' The parent box is visible for this editor (MyHasParent True) and holds the
                ' format string, so only its label is changed.
                LabelParent.Text = My.Resources.CubePlayerLocalization.Z00006_FORMAT_STRING
            Catch ex As Exception
            End Try
            txtItemName.Text = MyName
            txtParent.Text = MyFormatString
            txtExpression.Text = MyExpression
        End Sub

        ''' <summary>The measure created or edited; Nothing until the dialog is accepted.</summary>
        Public ReadOnly Property Measure() As Measure
            Get
                Return mvarMeasure
            End Get
        End Property

        Protected Overrides Function Save() As Boolean
            If mvarMeasureGroup Is Nothing Then Return False
            Dim name As String = txtItemName.Text.Trim
            If mvarMeasure Is Nothing Then
                ' Name and format string are trimmed, but the expression is passed as typed; a
                ' Nothing result keeps the dialog open in create mode.
                Dim item As Measure = mvarMeasureGroup.CreateMeasure(name, txtExpression.Text, txtParent.Text.Trim)
                If item Is Nothing Then Return False
                item.IsItDesignerLocalObject = IsItDesignerCall
                mvarMeasure = item
                Return True
            End If
            ' The measure's current solve order is passed back unchanged, since the dialog has no
            ' box for it.
            Return mvarMeasureGroup.EditMeasure(mvarMeasure, name, txtExpression.Text, txtParent.Text.Trim, mvarMeasure.SolveOrder)
        End Function

    End Class
End Namespace
