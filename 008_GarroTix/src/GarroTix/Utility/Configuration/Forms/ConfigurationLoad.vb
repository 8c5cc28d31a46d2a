' A dialog that offers the configuration groups and designer settings that can be picked from a
' configuration file, with every caption taken from localized resources or from Main's group-type
' names. OK sets the dialog result to OK and then either passes the dialog to the stored callback
' or closes the form itself. Cancel sets the result to Cancel and closes.
Namespace GarroTix.Utility.Configuration.Forms
Public Class ConfigurationLoad

    ' interface message
    Public Delegate Sub ConfiguratiloLoadProcedure(ByVal Dialog As ConfigurationLoad)

    ' member variables
    Private mvarCallback As ConfiguratiloLoadProcedure

#Region " constructors "

    ''' <summary>
    ''' Captions are assigned only after InitializeComponent, because the controls they are written
    ''' to are created there.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        Me.Text = My.Resources.CubePlayerLocalization.Z00134_CONFIG_IMPORT_CONFIGURATION_FILE

        MasterCatalogsCtl.Text = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog)
        RegisteredConnectionsCtl.Text = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.Connection)
        ControlPanelsCtl.Text = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.ControlPanel)
        TableStylesCtl.Text = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.TableStyle)
        GraphStylesCtl.Text = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.GraphStyle)
        CubeViewsCtl.Text = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.CubeView)

        OkCtl.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        CancelCtl.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

        DesignerSettingsCtl.Text = My.Resources.CubePlayerLocalization.Z00140_DESIGNER_CONFIGURATION
        CheckBoxControlPanelDefault.Text = My.Resources.CubePlayerLocalization.Z00140_CONTRO_PANEL_DEFAULT
        CheckBoxCubePlayerSettings.Text = My.Resources.CubePlayerLocalization.Z00140_CP_CONFIGURATION
        CheckBoxExcelFilePath.Text = My.Resources.CubePlayerLocalization.Z00140_EXCEL_FILE_PATH
        CheckBoxDocumentationFilePath.Text = My.Resources.CubePlayerLocalization.Z00140_DOCUMENTATION_FILE_PATH

    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor so all captions are set before the callback is
    ''' stored; passing Nothing makes OK close the form directly.
    ''' </summary>
    Public Sub New(ByVal Callback As ConfiguratiloLoadProcedure)
        MyClass.New()
        mvarCallback = Callback
    End Sub

#End Region

#Region " properties "

    ''' <summary>
    ''' May be changed after construction; whichever value is held when OK is clicked is the one
    ''' invoked.
    ''' </summary>
    Public Property Callback() As ConfiguratiloLoadProcedure
        Get
            Return mvarCallback
        End Get
        Set(ByVal value As ConfiguratiloLoadProcedure)
            mvarCallback = value
        End Set
    End Property

#End Region

#Region " private control procedure "

    Private Sub CancelCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelCtl.Click

        ' The result is set before Close so a caller waiting on the dialog sees Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub OkCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkCtl.Click

        ' Set before the callback runs, so the callback can read OK from the dialog it receives.
        Me.DialogResult = Windows.Forms.DialogResult.OK

        ' When a callback exists, this handler does not call Close.
        If Not mvarCallback Is Nothing Then
            Me.mvarCallback(Me)
        Else
            ' close dialog
            Me.Close()
        End If

    End Sub

#End Region

    Private Sub CheckBoxControlPanelDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxControlPanelDefault.CheckedChanged

    End Sub
End Class
End Namespace
