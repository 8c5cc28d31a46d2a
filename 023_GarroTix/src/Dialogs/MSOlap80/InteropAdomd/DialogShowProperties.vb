' Shows the properties of one OLAP metadata object as name/value rows in a list view. The object
' can be a connection, cube, dimension, Heirarchy, level, member, named set, inner query, local
' calculated member or set, or measure. When the object carries an MDX expression, a second tab
' shows it. The caller builds the dialog with an optional image list, may call ShowButtonIcons,
' then calls one ShowProperty overload before showing the form. Each overload clears the list and
' the header first. The tab state and the MDX text box are set back only in the constructor, so a
' reused instance keeps the expression tab from an earlier call when the new object has none. OK,
' Cancel and the Enter/Escape keys all end in the same hide step.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.ComponentModel

Namespace Dialogs.MSOlap80.InteropAdomd
'The dialog shows all properties of a ADOMD Object. 
Public Class DialogShowProperties
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' The image list is passed ByRef but only read. When it is Nothing, the base class's
    ''' ImageList16 stays in place. The strings set below come from the localization resources.
    ''' </summary>
    Public Sub New(Optional ByRef MyImagelist As ImageList = Nothing)
        MyBase.New()
        InitializeComponent()
        ' KeyPreview lets the form's KeyDown handler at the bottom see Enter and Escape before the
        ' focused list view or text box gets them.
        Me.KeyPreview = True

        'Initialize
        TabMain.SelectedPageIndex = 0
        ' The dialog opens showing only the property list. The ShowProperty overloads that find a
        ' non-empty expression switch the tabs back on.
        TabMain.HideTabs = True
        ' The MDX box starts empty, so a dialog that never gets an expression shows no stale text
        ' even if the tabs are later shown.
        TextBoxMDX.Text = ""

        'Set Imagelist
        If Not MyImagelist Is Nothing Then
            ' Every ShowProperty overload hands this list to the list view, and ShowButtonIcons
            ' reads button images from it by index. Both depend on whichever list ends up here.
            Me.ImageList16 = MyImagelist
        End If

        ' A missing resource throws out of this block and is swallowed. Any labels assigned before
        ' the failing line keep their localized text, and the rest keep their designer text.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_PROPERTIES
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_PROPERTIES

            'Translation for Printing
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

        Catch ex As Exception
            'Catch Exception if Resource File not found
        End Try

    End Sub
    '*********************************************************************************
    '** 1 Public property												
    '*********************************************************************************
#Region "Public property"

#End Region

    '*********************************************************************************
    '** 3 Button - Click-Events											
    '*********************************************************************************
#Region "Button - Click-Events"
    ''' <summary>
    ''' Sets the base class flag the caller reads and hides the form instead of closing it. The
    ''' instance and its list contents therefore survive for the caller.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The empty override replaces the base class's help handling, so the Help button does nothing
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        'Don't remove this empty method. It overrides the base method
    End Sub
    ''' <summary>
    ''' Cancel sets the same flag to True and hides the form exactly as OK does, so the caller
    ''' cannot tell the two apart from the flag.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.Hide()
    End Sub
#End Region
    '*********************************************************************************
    '** 5 Methods - Public											
    '*********************************************************************************
#Region "Methods - Public"
    ''' <summary>
    ''' Fills seven rows for a connection, from display name through registration date. Every row
    ''' uses image index 30 of the current ImageList16.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Connection)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        ' On Nothing the list stays empty and the header keeps its previous text. All overloads
        ' share this early exit.
        If MyItem Is Nothing Then Exit Sub
        ' The header shows the object's name in place of the localized title from the constructor.
        PanelTop.PanelText = MyItem.DisplayName       'Caption in dialog

        Dim ItemX As ListViewItem
        ItemX = ListViewControl.Items.Add("DisplayName")
        ItemX.SubItems.Add(MyItem.DisplayName)
        ItemX.ImageIndex = 30

        ItemX = ListViewControl.Items.Add("DomainName")
        ItemX.SubItems.Add(MyItem.DomainName)
        ItemX.ImageIndex = 30

        ItemX = ListViewControl.Items.Add("ServerName")
        ItemX.SubItems.Add(MyItem.ServerName)
        ItemX.ImageIndex = 30

        ItemX = ListViewControl.Items.Add("InstanceName")
        ItemX.SubItems.Add(MyItem.InstanceName)
        ItemX.ImageIndex = 30

        ItemX = ListViewControl.Items.Add("DatabaseName")
        ItemX.SubItems.Add(MyItem.DatabaseName)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("CubeName")
        ItemX.SubItems.Add(MyItem.CubeName)
        ItemX.ImageIndex = 30

        'Registration Time
        ItemX = ListViewControl.Items.Add("RegistrationDate")
        ' ToLongDateString formats with the current culture, so the row text changes with the
        ' user's regional settings.
        ItemX.SubItems.Add(MyItem.RegistrationDate.ToLongDateString)
        ItemX.ImageIndex = 30
    End Sub
    ''' <summary>
    ''' Three rows: name, owning database and server network name. Database and Server are
    ''' dereferenced without a check, so a cube without them raises a NullReferenceException out of
    ''' this call.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Cube)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub
        PanelTop.PanelText = MyItem.Name       'Caption in dialog

        Dim ItemX As ListViewItem
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30
    End Sub
    ''' <summary>
    ''' Six rows that walk up the parent chain: cube, database, server. Each parent is expected to
    ''' be set.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Dimension)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub
        PanelTop.PanelText = MyItem.Name       'Caption in dialog

        Dim ItemX As ListViewItem
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Caption
        ItemX = ListViewControl.Items.Add("Caption")
        ItemX.SubItems.Add(MyItem.Caption)
        ItemX.ImageIndex = 30

        ' UniqueName
        ItemX = ListViewControl.Items.Add("UniqueName")
        ItemX.SubItems.Add(MyItem.UniqueName)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30
    End Sub
    ''' <summary>
    ''' Seven rows. The parent row is labelled "Dimension" and read from the Dimension property,
    ''' then cube, database and server follow.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Heirarchy)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Caption
        ItemX = ListViewControl.Items.Add("Caption")
        ItemX.SubItems.Add(MyItem.Caption)
        ItemX.ImageIndex = 30

        ' UniqueName
        ItemX = ListViewControl.Items.Add("UniqueName")
        ItemX.SubItems.Add(MyItem.UniqueName)
        ItemX.ImageIndex = 30


        'Parent
        ItemX = ListViewControl.Items.Add("Dimension")
        ItemX.SubItems.Add(MyItem.Dimension.Name)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30
    End Sub
    ''' <summary>
    ''' Eight rows. The "Hierarchy" label is spelled normally, while the value is read from the
    ''' Heirarchy property as the type names it.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Level)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Caption
        ItemX = ListViewControl.Items.Add("Caption")
        ItemX.SubItems.Add(MyItem.Caption)
        ItemX.ImageIndex = 30

        ' UniqueName
        ItemX = ListViewControl.Items.Add("UniqueName")
        ItemX.SubItems.Add(MyItem.UniqueName)
        ItemX.ImageIndex = 30

        'Dimension
        ItemX = ListViewControl.Items.Add("Dimension")
        ItemX.SubItems.Add(MyItem.Dimension.Name)
        ItemX.ImageIndex = 30

        'Heirarchy
        ItemX = ListViewControl.Items.Add("Hierarchy")
        ItemX.SubItems.Add(MyItem.Heirarchy.Name)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30

    End Sub
    ''' <summary>
    ''' Nine rows. The "Caption" row takes its value from MemberCaption, not from a Caption
    ''' property.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Member)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Caption
        ItemX = ListViewControl.Items.Add("Caption")
        ItemX.SubItems.Add(MyItem.MemberCaption)
        ItemX.ImageIndex = 30

        ' UniqueName
        ItemX = ListViewControl.Items.Add("UniqueName")
        ItemX.SubItems.Add(MyItem.UniqueName)
        ItemX.ImageIndex = 30

        'Dimension
        ItemX = ListViewControl.Items.Add("Dimension")
        ItemX.SubItems.Add(MyItem.Dimension.Name)
        ItemX.ImageIndex = 30

        'Heirarchy
        ItemX = ListViewControl.Items.Add("Hierarchy")
        ItemX.SubItems.Add(MyItem.Heirarchy.Name)
        ItemX.ImageIndex = 30

        'Level
        ItemX = ListViewControl.Items.Add("Level")
        ItemX.SubItems.Add(MyItem.Level.Name)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30

    End Sub
    ''' <summary>
    ''' Five rows, plus the MDX tab when SetExpression is non-empty. SetDimensions goes into the
    ''' list as a sub-item value as it stands.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As NamedSet)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30

        'SetDimensions
        ItemX = ListViewControl.Items.Add("SetDimensions")
        ItemX.SubItems.Add(MyItem.SetDimensions)
        ItemX.ImageIndex = 30

        'Expression
        If Not MyItem.SetExpression = "" Then
            TabMain.HideTabs = False
            TextBoxMDX.Text = MyItem.SetExpression
        End If
    End Sub
    ''' <summary>
    ''' Five rows. The "Group" row reads CPInnerQueryGroup.Name, and the MDX tab is driven by
    ''' MdxCommand.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As CPInnerQuery)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30

        'Group
        ItemX = ListViewControl.Items.Add("Group")
        ' CPInnerQueryGroup is dereferenced directly, so a query without a group throws here. The
        ' rows already added stay in the list.
        ItemX.SubItems.Add(MyItem.CPInnerQueryGroup.Name)
        ItemX.ImageIndex = 30

        'Expression
        If Not MyItem.MdxCommand = "" Then
            TabMain.HideTabs = False
            TextBoxMDX.Text = MyItem.MdxCommand
        End If
    End Sub
    ''' <summary>
    ''' Only the name row is unconditional. Every context row is gated on ParentMember.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As LocalCalculatedMember)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        ' The context properties are read only inside this branch. A member without a parent
        ' member but with an expression therefore shows one row plus the visible MDX tab. With a
        ' parent member it shows eight rows.
        If Not MyItem.ParentMember Is Nothing Then
            'Dimension
            ItemX = ListViewControl.Items.Add("Dimension")
            ItemX.SubItems.Add(MyItem.Dimension.Name)
            ItemX.ImageIndex = 30

            'Heirarchy
            ItemX = ListViewControl.Items.Add("Hierarchy")
            ItemX.SubItems.Add(MyItem.Heirarchy.Name)
            ItemX.ImageIndex = 30

            'Level
            ItemX = ListViewControl.Items.Add("Level")
            ItemX.SubItems.Add(MyItem.Level.Name)
            ItemX.ImageIndex = 30

            'Parent
            ItemX = ListViewControl.Items.Add("Parent")
            ItemX.SubItems.Add(MyItem.ParentMember.Name)
            ItemX.ImageIndex = 30

            'Cube
            ItemX = ListViewControl.Items.Add("Cube")
            ItemX.SubItems.Add(MyItem.Cube.Name)
            ItemX.ImageIndex = 30

            'Database
            ItemX = ListViewControl.Items.Add("Database")
            ItemX.SubItems.Add(MyItem.Database.Name)
            ItemX.ImageIndex = 30

            'Server
            ItemX = ListViewControl.Items.Add("Server")
            ItemX.SubItems.Add(MyItem.Server.NetworkName)
            ItemX.ImageIndex = 30
        End If

        'Expression
        If Not MyItem.Expression = "" Then
            TabMain.HideTabs = False
            TextBoxMDX.Text = MyItem.Expression
        End If
    End Sub
    ''' <summary>
    ''' The set's context rows are gated on Heirarchy rather than on a parent member. The set gets
    ''' one row without a Heirarchy, or six rows when it has one.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As LocalCalculatedSet)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub

        'Caption in dialog
        PanelTop.PanelText = MyItem.Name

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        ' Only Heirarchy is checked. Dimension, Cube, Database and Server inside the branch are
        ' expected to be set whenever it is.
        If Not MyItem.Heirarchy Is Nothing Then
            'Dimension
            ItemX = ListViewControl.Items.Add("Dimension")
            ItemX.SubItems.Add(MyItem.Dimension.Name)
            ItemX.ImageIndex = 30

            'Heirarchy
            ItemX = ListViewControl.Items.Add("Hierarchy")
            ItemX.SubItems.Add(MyItem.Heirarchy.Name)
            ItemX.ImageIndex = 30

            'Cube
            ItemX = ListViewControl.Items.Add("Cube")
            ItemX.SubItems.Add(MyItem.Cube.Name)
            ItemX.ImageIndex = 30

            'Database
            ItemX = ListViewControl.Items.Add("Database")
            ItemX.SubItems.Add(MyItem.Database.Name)
            ItemX.ImageIndex = 30

            'Server
            ItemX = ListViewControl.Items.Add("Server")
            ItemX.SubItems.Add(MyItem.Server.NetworkName)
            ItemX.ImageIndex = 30
        End If

        'Expression
        If Not MyItem.Expression = "" Then
            TabMain.HideTabs = False
            TextBoxMDX.Text = MyItem.Expression
        End If

    End Sub
    ''' <summary>
    ''' Nine rows like the member overload. Caption comes from MemberCaption, and the MDX tab is
    ''' driven by MemberExpression.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As Measure)
        ListViewControl.SmallImageList = Me.ImageList16
        ListViewControl.Items.Clear()
        If MyItem Is Nothing Then Exit Sub
        PanelTop.PanelText = MyItem.Name       'Caption in dialog

        Dim ItemX As ListViewItem

        'Name
        ItemX = ListViewControl.Items.Add("Name")
        ItemX.SubItems.Add(MyItem.Name)
        ItemX.ImageIndex = 30

        'Caption
        ItemX = ListViewControl.Items.Add("Caption")
        ItemX.SubItems.Add(MyItem.MemberCaption)
        ItemX.ImageIndex = 30

        ' Unique Name
        ItemX = ListViewControl.Items.Add("UniqueName")
        ItemX.SubItems.Add(MyItem.UniqueName)
        ItemX.ImageIndex = 30

        'Dimension
        ItemX = ListViewControl.Items.Add("Dimension")
        ItemX.SubItems.Add(MyItem.Dimension.Name)
        ItemX.ImageIndex = 30

        'Heirarchy
        ItemX = ListViewControl.Items.Add("Hierarchy")
        ItemX.SubItems.Add(MyItem.Heirarchy.Name)
        ItemX.ImageIndex = 30

        'Level
        ItemX = ListViewControl.Items.Add("Level")
        ItemX.SubItems.Add(MyItem.Level.Name)
        ItemX.ImageIndex = 30

        'Cube
        ItemX = ListViewControl.Items.Add("Cube")
        ItemX.SubItems.Add(MyItem.Cube.Name)
        ItemX.ImageIndex = 30

        'Database
        ItemX = ListViewControl.Items.Add("Database")
        ItemX.SubItems.Add(MyItem.Database.Name)
        ItemX.ImageIndex = 30

        'Server
        ItemX = ListViewControl.Items.Add("Server")
        ItemX.SubItems.Add(MyItem.Server.NetworkName)
        ItemX.ImageIndex = 30

        'Expression
        If Not MyItem.MemberExpression = "" Then
            TabMain.HideTabs = False
            TextBoxMDX.Text = MyItem.MemberExpression
        End If
    End Sub
    ''' <summary>
    ''' Puts the button images and the form icon in place. Call it after the constructor, so that
    ''' any image list passed in is the one used.
    ''' </summary>
    Friend Sub ShowButtonIcons()
        Try
            ' Only the list view assignment is guarded against a missing image list.
            If Not Me.ImageList16 Is Nothing Then ListViewControl.SmallImageList = Me.ImageList16

            ' With no image list, or one holding 170 or fewer images, this indexing throws. The
            ' Catch then skips the remaining button images and the form icon.
            ButtonHelp.Image = Me.ImageList16.Images(167)
            ButtonOk.Image = Me.ImageList16.Images(168)
            ButtonCancel.Image = Me.ImageList16.Images(169)

            ' The form icon comes from a shared helper and is set only when all three button
            ' images were found.
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
            'Catch Exception if images not available
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Works on PanelTop.Text, while the constructor and the ShowProperty overloads write
    ''' PanelTop.PanelText. Whether the two are linked depends on the panel control.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return Me.PanelTop.Text
        End Get
        Set(ByVal Value As String)
            Me.PanelTop.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs only because KeyPreview is on. Enter does nothing while OK is disabled, and Escape
    ''' always goes through the cancel path. Both call the overridden handlers directly with a
    ''' Nothing sender.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Me.ButtonOk.Enabled = False Then Exit Sub
                Me.OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub
End Class
End Namespace 'End Namespace GarroTix.Dialogs.MSOlap80.InteropAdomd
