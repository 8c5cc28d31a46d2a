' Shows a cube's views in a list grouped by view type and lets the user add, edit, delete and pick
' the default view. The cube constructor fills the list, and each row's Tag holds its CubeView,
' which every handler reads back. Add and Edit open a View form without blocking. That form
' reports back through m_ViewCallback, which inserts or refreshes the matching row. Deletions and
' default changes are written through the CubeViews Xml methods. After each change the owner is
' notified through the CallBack delegate and Changed is raised.
Namespace GarroTix.CubePlayer.Viewer
Public Class Views

    ''' <summary>
    ''' Cube whose CubeViews collection is listed and edited; the list handlers read it, so the form
    ''' must be built with the cube constructor before they run.
    ''' </summary>
    Private mvarCube As Connectors.MSOlap80.AdomdInterop.Server.Cube
    ''' <summary>
    ''' Invoked after each deletion and each add or edit reported by a View form, passing this form;
    ''' it must be assigned before those actions, since it is invoked directly.
    ''' </summary>
    Private mvarCallback As CallBackProcedure
    ''' <summary>
    ''' Set True after a deletion or a View callback and never reset here, so it reports whether
    ''' anything changed while the form was open.
    ''' </summary>
    Private mvarChanged As Boolean
    Public Delegate Sub CallBackProcedure(ByVal Views As Views)

    ''' <summary>
    ''' Localizes captions and takes images and the icon from the main form; any exception here is
    ''' swallowed, so the form still opens with its designer defaults.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEWS_MANAGE
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEWS_MANAGE
            V_Type.Text = My.Resources.CubePlayerLocalization.Z00068_TYPE
            V_Name.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            AddCtl.Text = My.Resources.CubePlayerLocalization.MENU_ADD & "..."
            EditCtl.Text = My.Resources.CubePlayerLocalization.MENU_EDIT & "..."
            RemoveCtl.Text = My.Resources.CubePlayerLocalization.Z00134_DELETE
            DefaultCtl.Text = My.Resources.CubePlayerLocalization.ELEMENT_DEFAULT
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Builds the list from the cube's views; it calls the parameterless constructor first, so
    ''' captions are already localized.
    ''' </summary>
    Public Sub New(ByVal Cube As Connectors.MSOlap80.AdomdInterop.Server.Cube)

        Me.New()

        mvarCube = Cube


        ViewsCtl.SmallImageList = FormMain.MainForm.ImageList16Olap


        Dim groupHash As New Dictionary(Of String, ListViewGroup)

        ' Each group uses the type name as both key and header, so rows can later find their group
        ' with the same string, here and in m_ViewCallback.
        ViewsCtl.Groups.Add(View.GetTypeName(Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.System), View.GetTypeName(Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.System))
        ViewsCtl.Groups.Add(View.GetTypeName(Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.Persistent), View.GetTypeName(Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.Persistent))
        ViewsCtl.Groups.Add(View.GetTypeName(Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined), View.GetTypeName(Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined))

        ' One row per view, with the type name in the first column and the view name in the
        ' second.
        For Each mvarV As Connectors.MSOlap80.AdomdInterop.Server.CubeView In mvarCube.CubeViews

            Dim mvarCtl As ListViewItem
            Dim mvarGroup As String

            mvarGroup = View.GetTypeName(mvarV.Type)

            mvarCtl = New ListViewItem(New String() {mvarGroup, mvarV.Name})
            ' The Tag keeps the CubeView object itself, which selection, delete, default and
            ' callback handling all cast back from it.
            mvarCtl.Tag = mvarV
            mvarCtl.Group = ViewsCtl.Groups(mvarGroup)

            ' Each type gets its own image index; a type not listed here keeps the item's default
            ' image.
            Select Case mvarV.Type
                Case Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.System
                    mvarCtl.ImageIndex = 5
                Case Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.Persistent
                    mvarCtl.ImageIndex = 29
                Case Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined
                    mvarCtl.ImageIndex = 32
            End Select

            ' Compares by reference; the default view's name gets the localized default marker
            ' appended in parentheses.
            If mvarV Is mvarCube.CubeViews.SelectedCubeView Then
                mvarCtl.SubItems(1).Text = mvarCtl.SubItems(1).Text & " (" & My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEW_DEFAULT & ")"
            End If

            ViewsCtl.Items.Add(mvarCtl)

        Next

        ' No row is selected yet, so this leaves Edit and Remove disabled.
        SetCtls()

    End Sub
    Public Property Cube() As Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Return mvarCube
        End Get
        Set(ByVal Value As Connectors.MSOlap80.AdomdInterop.Server.Cube)

            ' Only replaces the field; the list built by the constructor is not rebuilt.
            mvarCube = Value

        End Set
    End Property



    Public Property CallBack() As CallBackProcedure
        Get
            Return mvarCallback
        End Get
        Set(ByVal Value As CallBackProcedure)
            mvarCallback = Value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Return mvarChanged
        End Get
        Set(ByVal Value As Boolean)
            mvarChanged = Value
        End Set
    End Property

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()

    End Sub


    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewsCtl.DoubleClick
        m_EditItem()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewsCtl.SelectedIndexChanged


        SetCtls()

    End Sub

    ''' <summary>
    ''' Add stays enabled at all times, while Edit and Remove are enabled only for a selected
    ''' user-defined view, so system and persistent views stay read-only. DefaultCtl is not touched,
    ''' so any view type can be made the default.
    ''' </summary>
    Public Sub SetCtls()

        AddCtl.Enabled = True
        If ViewsCtl.SelectedItems.Count > 0 Then
            Dim Item As ListViewItem = ViewsCtl.SelectedItems.Item(0)


            RemoveCtl.Enabled = CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Type = Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined
            EditCtl.Enabled = CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Type = Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined

        Else
            RemoveCtl.Enabled = False
            EditCtl.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Opens a View form for the first selected row, but only if it is user-defined; edits come
    ''' back through m_ViewCallback rather than a return value.
    ''' </summary>
    Private Sub m_EditItem()

        Try

            If ViewsCtl.SelectedItems.Count > 0 Then
                Dim Item As ListViewItem = ViewsCtl.SelectedItems.Item(0)

                If CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Type = Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined Then
                    Dim mvarView As New View(CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView))


                    With mvarView
                        .CallBack = AddressOf m_ViewCallback
                        ' Centres the View over this form. For example, with Left 100, Width 600
                        ' and a View width of 400, X is 100 + 300 - 200 = 200; Y is worked out the
                        ' same way.
                        .Location = New Point(Left + Width / 2 - .Width / 2, Top + Height / 2 - .Height / 2)
                    End With


                    mvarView.Show(Me)


                    With mvarView
                        ' Centres again after Show, using the View's size once it is shown.
                        .Location = New Point(Left + Width / 2 - .Width / 2, Top + Height / 2 - .Height / 2)
                    End With


                    ' Drops only the local reference; the shown View stays open, owned by this
                    ' form.
                    mvarView = Nothing

                End If


            End If


        Catch ex As Exception

            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try


    End Sub


    ''' <summary>
    ''' After a Yes to the confirmation, the view is removed from the Xml store first and then from
    ''' the collection, and its row is removed too.
    ''' </summary>
    Private Sub RemoveCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveCtl.Click


        Try

            If ViewsCtl.SelectedItems.Count > 0 Then
                Dim Item As ListViewItem = ViewsCtl.SelectedItems.Item(0)

                If CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Type = Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined Then
                    If MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.Z00133_DELETE_QUESTION_NAMES, "'" & CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Name & "'"), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then


                        mvarCube.CubeViews.XmlRemoveView(CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView))

                        mvarCube.CubeViews.Remove(CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView))
                        Changed = True

                        ' The index is captured before Remove, because a detached item no longer
                        ' reports its position.
                        Dim Index As Integer = Item.Index

                        Item.Remove()

                        If ViewsCtl.Items.Count > 0 Then
                            ' If the last row was deleted, selection moves up one. For example,
                            ' deleting index 2 of 3 leaves a count of 2, so index 1 is selected;
                            ' deleting index 0 selects the new index 0.
                            If Index = ViewsCtl.Items.Count Then
                                Index = Index - 1
                            End If

                            ViewsCtl.Items.Item(Index).Selected = True
                        End If


                        mvarCallback.Invoke(Me)


                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Picks a name not yet used among user-defined views and opens a View form for a new CubeView.
    ''' The row only appears when that form calls back.
    ''' </summary>
    Private Sub AddCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddCtl.Click


        Try

            Dim mvarV As View
            Dim mvarName As String = My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEW_NEW
            Dim Index As Integer = 0

            ' Lookup keys are prefixed with the type, so only user-defined names clash. If the
            ' base name and "name 1" exist, the loop ends with "name 2".
            Do While mvarCube.CubeViews.Contains("UserDefined\" & mvarName)
                Index = Index + 1
                mvarName = My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEW_NEW & " " & CStr(Index)
            Loop


            mvarV = New View(New Connectors.MSOlap80.AdomdInterop.Server.CubeView(mvarCube, Connectors.MSOlap80.AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined, mvarName))

            With mvarV
                .CallBack = AddressOf m_ViewCallback
                .Location = New Point(Left + Width / 2 - .Width / 2, Top + Height / 2 - .Height / 2)
            End With

            mvarV.Show(Me)

            With mvarV
                .Location = New Point(Left + Width / 2 - .Width / 2, Top + Height / 2 - .Height / 2)
            End With

            mvarV = Nothing


        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub


    ''' <summary>
    ''' Receives a View form's result and matches it to a row by GUID rather than by reference or
    ''' name, so a renamed view still finds its row.
    ''' </summary>
    Private Sub m_ViewCallback(ByVal View As View)

        Try
            Dim mvarCtl As ListViewItem = Nothing


            For Each mvarCtlitem As ListViewItem In ViewsCtl.Items
                If CType(mvarCtlitem.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).GUID = View.CubeView.GUID Then
                    mvarCtl = mvarCtlitem
                    Exit For
                End If
            Next


            If mvarCtl Is Nothing Then
                ' No matching row means the view is new; it gets the user-defined image index and
                ' group, matching what the constructor gives that type, which is the only type
                ' AddCtl creates.
                mvarCtl = New ListViewItem(New String() {View.GetTypeName(View.CubeView.Type), View.CubeView.Name})
                mvarCtl.ImageIndex = 32
                mvarCtl.Tag = View.CubeView
                mvarCtl.Group = ViewsCtl.Groups(View.GetTypeName(View.CubeView.Type))
                ViewsCtl.Items.Add(mvarCtl)
            Else

                ' Both columns are refreshed from the edited view, and the default marker is
                ' reapplied because the name text is overwritten.
                mvarCtl.SubItems(0).Text = View.GetTypeName(View.CubeView.Type)
                mvarCtl.SubItems(1).Text = View.CubeView.Name
                If mvarCtl.Tag Is mvarCube.CubeViews.SelectedCubeView Then
                    mvarCtl.SubItems(1).Text = mvarCtl.SubItems(1).Text & " (" & My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEW_DEFAULT & ")"
                End If

            End If

            ' Selecting the row also runs SetCtls through SelectedIndexChanged.
            mvarCtl.Selected = True


            mvarCallback.Invoke(Me)
            Changed = True

        Catch ex As Exception
            ' The error is shown here and then rethrown, so it also reaches the View form that
            ' called back.
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        End Try

    End Sub

    Private Sub EditCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditCtl.Click

        m_EditItem()
    End Sub

    Private Sub DefaultCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefaultCtl.Click

        m_SetDefault()

    End Sub

    ''' <summary>
    ''' Moves the default marker to the selected row, updates SelectedCubeView and writes the choice
    ''' through XmlSetDefaultView.
    ''' </summary>
    Private Sub m_SetDefault()

        Try

            If ViewsCtl.SelectedItems.Count > 0 Then
                Dim Item As ListViewItem = ViewsCtl.SelectedItems.Item(0)


                ' This must run before SelectedCubeView is reassigned, because it finds the old
                ' default by comparing with the current value; it restores that row's bare name.
                For Each mvarCtl As ListViewItem In ViewsCtl.Items
                    If mvarCtl.Tag Is mvarCube.CubeViews.SelectedCubeView Then
                        mvarCtl.SubItems(1).Text = CType(mvarCtl.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Name
                    End If
                Next


                mvarCube.CubeViews.SelectedCubeView = CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView)
                Item.SubItems(1).Text = CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView).Name & " (" & My.Resources.CubePlayerLocalization.Z00133_CUBE_VIEW_DEFAULT & ")"

                mvarCube.CubeViews.XmlSetDefaultView(CType(Item.Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView))

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Closes the form; changes were already written as they were made.
    ''' </summary>
    Private Sub ButtonCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()

    End Sub
End Class
End Namespace
