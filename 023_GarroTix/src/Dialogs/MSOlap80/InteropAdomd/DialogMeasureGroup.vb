Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Asks for the name of a new measure group and creates it on the measures level.
    ''' </summary>
    Public Class DialogMeasureGroup
        Inherits DialogDefinitionEditorBase

        Private mvarLevel As Level
        Private mvarMeasureGroup As CPMeasureGroup

        Public Sub New(ByRef MyLevel As Level)
            MyBase.New(Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_CREATE_MEASURE_GROUP, False, False)
            mvarLevel = MyLevel
            Try
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_MEASURE_GROUP_CAPTION
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_MEASURE_GROUP_TITLE
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>The group created; Nothing until the dialog is accepted.</summary>
        Public ReadOnly Property MeasureGroup() As CPMeasureGroup
            Get
                Return mvarMeasureGroup
            End Get
        End Property

        Protected Overrides Function Save() As Boolean
            If mvarLevel Is Nothing Then Return False
            mvarMeasureGroup = mvarLevel.CreateMeasureGroup(txtItemName.Text.Trim)
            Return mvarMeasureGroup IsNot Nothing
        End Function

    End Class
End Namespace
