' Lets the user pick an OLAP cube from a server passed to the constructor. The constructor stores
' the server, subscribes to the cube-source control's property events, applies the language,
' localizes the captions and loads the header icon. The server is handed to the cube-source
' control only on the first Activated event, so browsing starts once the form is on screen. Every
' property event clears the selection and disables OK, and only a CubeSelected event carrying a
' Cube enables it again. OK and Cancel set mvarDialogOk and hide the form, so the caller can still
' read SelectedCube afterwards.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.My.Resources

Namespace Dialogs.MSOlap80.InteropAdomd

Public Class DialogSelectOlapCube
    Implements Constants.ILocalization

    ''' <summary>
    ''' Set at the end of the constructor and cleared on the first activation, so the server is
    ''' assigned to the cube source once, even though Activated fires each time the form regains
    ''' focus.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarSelectedServer As AdomdInterop.Server.Server
    ''' <summary>
    ''' Holds Nothing until a CubeSelected event delivers a Cube, and is reset to Nothing on every
    ''' property event.
    ''' </summary>
    Private mvarSelectedCube As AdomdInterop.Server.Cube

    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.Default

    ''' <summary>
    ''' Assigned to the shared CubePlayerLocalization.Culture, so it changes resource lookups for
    ''' all code using those resources, not only this dialog.
    ''' </summary>
    Private mvarCulture As System.Globalization.CultureInfo

    Public Sub New(ByRef MyServer As AdomdInterop.Server.Server, Optional ByVal MySelectedLanguage As LanguageEnum = LanguageEnum.Default)
        MyBase.New()

        InitializeComponent()

        ' handle events on it
        With Me
            mvarSelectedServer = MyServer
            mvarSelectedCube = Nothing
            AddHandler mvarCubeSource.PropertyEvent, AddressOf OnCubeSourcePropertyChanged
        End With

        Try
            ' Language setup
            Me.SelectedLanguage = MySelectedLanguage

            ' Covers that case: mvarCulture ends as the invariant culture from
            ' CreateSpecificCulture("").
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

            ' Any exception from the language or caption setup is swallowed, so the dialog still
            ' opens with the designer's captions.
            ResetLocalization()
        Catch ex As Exception
        End Try

        ' Armed here so the first Activated event connects to the server.
        mvarFirstPass = True

        ' other inits
        Call PrepareHeaderIcons()

    End Sub

    '
    ' Property change event handlers 
    '
    Private Sub OnCubeSourcePropertyChanged(ByRef MySender As GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property, ByRef MyData As Object)
        ' assume that no cube is selected
        mvarSelectedCube = Nothing
        ' OK is disabled before the data is inspected, so any event other than a valid cube
        ' selection leaves nothing to confirm.
        Me.cmdOK.ButtonEnabled = False


        Dim cube As AdomdInterop.Server.Cube
        ' A Nothing payload returns with the selection already cleared.
        If MyData Is Nothing Then
            Exit Sub
        End If

        Select Case MyProperty

            ' These cases have empty bodies, so they match and leave the selection cleared; only
            ' CubeSelected below can enable OK.
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.NoSelection
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.ServerSelected
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.DatabaseSelected
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.CubesSelected
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.ServersSelected
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.DatabasesSelected
            Case GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.CubeSelected

                ' Compares the exact type name rather than using TypeOf, so a type derived from
                ' Cube is rejected too; for example, a Database object exits here with OK still
                ' disabled.
                If MyData.GetType.FullName <> "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube" Then
                    Exit Select
                End If

                ' Assigns from Object without a cast, which compiles only with Option Strict Off.
                cube = MyData
                mvarSelectedCube = cube
                Me.cmdOK.ButtonEnabled = True

        End Select

    End Sub

    '
    ' services
    '
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedServer() As AdomdInterop.Server.Server
        Get
            Return mvarSelectedServer
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedCube() As AdomdInterop.Server.Cube
        Get
            Return mvarSelectedCube
        End Get
    End Property

    '
    '	Windows Procedures
    '

    '	Activate
    '	==================================================================
    '	Al activar el dialogo, lo primero que tenemos que hacer es
    '	conectarnos al servidor seleccionado por el usuario.
    '	==================================================================
    Private Sub OnDialogSelectCubeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If mvarFirstPass Then
            mvarFirstPass = False

            ' Repaints the form before the server is assigned to the cube source below.
            Me.Refresh()
            ' conectarse al servidor pasado mediante la property Server
            mvarCubeSource.ExpandAllNodes = False
            mvarCubeSource.Server = mvarSelectedServer

        End If
    End Sub

    '	OnButtonCancelClick
    '	=========================================================================
    '	Hay que poner a false el valor de dialogo ok por defecto
    '	=========================================================================
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        ' poner a false el valor
        mvarDialogOk = False
        ' Hide rather than Close keeps the instance, and its SelectedCube, available to the
        ' caller.
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Help is overridden with an empty body, so clicking it does nothing.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        ' poner a true el valor
        mvarDialogOk = True
        Me.Hide()

    End Sub

    '	PrepareHeaderIcons
    '	==============================================================
    '	Preparamos los iconos asociados al header
    '	==============================================================
    Private Sub PrepareHeaderIcons()
        Dim icon As System.Drawing.Icon
        Dim assembly As System.Reflection.Assembly
        Dim stream As System.IO.Stream

        ' Cleared and set to 32-bit 32x32 before any image is added, so the icon keeps its alpha
        ' channel.
        ImageListHeader.Images.Clear()
        ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)

        ' get assembly
        assembly = System.Reflection.Assembly.GetExecutingAssembly

        ' The name must match the embedded resource exactly; if the stream is Nothing, the Icon
        ' constructor throws, and the dialog constructor does not catch it.
        stream = assembly.GetManifestResourceStream("Cube.ico")
        icon = New System.Drawing.Icon(stream)
        GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageListHeader)
        ' Both are disposed after adding; index 0 below is the first image added after the Clear.
        icon.Dispose()
        stream.Dispose()

        ' assign to panel
        PanelTop.Image = ImageListHeader.Images(0)

    End Sub

    '
    ' Languge localization
    '
    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization
        ' The first missing resource throws and leaves the later captions unchanged, with the
        ' empty Catch hiding it.
        Try
            ' the localization label of the interface
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CUBE_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CUBE_TITLE
            Me.cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.cmdHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.cmdOK.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The setter does not refresh the captions; call ResetLocalization after changing the
    ''' language.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)

            ' Assigning the same value leaves mvarCulture untouched.
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value

                ' Keeps mvarCulture non-null even when the new value matches none of the cases
                ' below.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                ' For example, Croatian maps to hr-HR; any value not listed keeps the previous
                ' culture.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.Default
                        ' Default maps to the invariant culture, so lookups use the neutral
                        ' resource strings.
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.FRENCH
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.GERMAN
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.SPANISH
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

                ' Stored in the shared resource class, so every later lookup uses this culture
                ' until it is set again.
                My.Resources.CubePlayerLocalization.Culture = mvarCulture

            End If

        End Set
    End Property

End Class

End Namespace
