' Builds and configures a toolbar list view used by the OLAP query designer, whose server,
' database and cube are always read through the query designer passed to the constructor. The
' constructor stores the data type and designer, styles the list and attaches a tooltip. Except
' for http/https sources, it then makes sure a date-format definition XML exists under
' Documents\GarroTix.CubePlayer\DTF for the current server, database and cube, and loads it into
' DateFormats. A title click on a measure list asks an ancestor form, by reflection, to move
' measures to the other axis. Private helpers strip MDX brackets from unique names.
Option Compare Text

Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView

        ''' <summary>
        ''' Any exception raised inside the body is caught by the empty outer Catch, so construction
        ''' never fails but can leave the control only partly set up, for example with DateFormats
        ''' unset or the event handlers unattached.
        ''' </summary>
        Public Sub New(ByRef MyQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, Optional ByVal MyDataType As DataTypeEnum = DataTypeEnum.Undefined)
            MyBase.New()

            Try

                InitializeComponent()

                ' The data type decides two things later: the filter background here and whether
                ' KlikNaLabel reacts at all.
                mvarDataType = MyDataType

                ' Server, Database and Cube all read through mvarQueryDesigner.Cube, so this
                ' assignment must come before the first use of Server below.
                mvarQueryDesigner = MyQueryDesigner
                mvarSelectedItem = Nothing

                ' Filter lists get the lighter ControlLight background so they look different from
                ' the other list types.
                If mvarDataType = DataTypeEnum.FilterData Then
                    ListViewControl.BackColor = SystemColors.ControlLight
                End If

                If ListViewControl IsNot Nothing Then
                    ListViewControl.CheckBoxes = True
                End If

                ' The tooltip is bound to the list view's window handle, so the list view has to
                ' exist at this point, which InitializeComponent ensures.
                mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32, "", True, 1000, True, Color.SteelBlue, Color.White)

                Dim DBFpath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                ' The file key starts as the server display name with each backslash turned into a
                ' dot, using a case-sensitive Binary comparison. For example, HOST\INST becomes
                ' HOST.INST.
                Dim DBFname As String = Replace(Server.DisplayName, "\", ".", , , CompareMethod.Binary)

                ' Leaving here for http/https sources skips the DateFormats file, so DateFormats
                ' stays Nothing. The title-click and resize handlers are still attached.
                If (DBFname.ToLower.StartsWith("http:") Or DBFname.ToLower.StartsWith("https:")) Then
                    AddHandler SHTitle.Click, AddressOf Me.KlikNaLabel
                    AddHandler ListViewControl.Resize, AddressOf Me.ListViewControl_Resize
                    Exit Sub
                End If
                ' Definitions live under Documents\GarroTix.CubePlayer\DTF, one file per server,
                ' database and cube.
                DBFpath = DBFpath & "\GarroTix.CubePlayer\DTF"
                ' Both branches compute DBFname the same way. When the folder is missing, it is
                ' created and a fresh definition is always saved. When the folder exists, a
                ' definition is saved only if the file for this server, database and cube is
                ' absent.
                If Not System.IO.Directory.Exists(DBFpath) Then
                    Try
                        System.IO.Directory.CreateDirectory(DBFpath)

                        ' For a local .cub file, the key becomes the bare file name. For example,
                        ' C:\Data\Sales.cub splits on backslashes to Sales.cub, and then to Sales.
                        ' This replaces the dotted path built above.
                        If Server.DisplayName.ToLower.EndsWith(".cub".ToLower) Then
                            Dim strServer() As String = Split(Server.DisplayName, "\", , CompareMethod.Binary)
                            If Not String.IsNullOrEmpty(strServer(strServer.Length - 1)) Then
                                DBFname = strServer(strServer.Length - 1).ToString
                                DBFname = Replace(DBFname, ".cub", "", , , CompareMethod.Binary)
                            End If
                        Else
                            ' Each of these four server kinds is matched either by its
                            ' display-name prefix or by its ServerType. Slashes become the token
                            ' [(€)], and colons, spaces and equals signs are removed. For example,
                            ' ORACLE: host/db becomes ORACLEhost[(€)]db.
                            If Server.DisplayName.ToUpper.StartsWith("ORACLE:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.ORACLE) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")
                            ElseIf Server.DisplayName.ToUpper.StartsWith("MONDRIAN:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MONDRIAN) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")
                            ElseIf Server.DisplayName.ToUpper.StartsWith("ESSBASE:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.ESSBASE) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")
                            ElseIf Server.DisplayName.ToUpper.StartsWith("TM1COGNOS:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.TM1) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")

                            End If
                        End If

                        ' The definition is created from the key, the database name and the cube
                        ' name, and then written into the DTF folder.
                        DateFormats = New DateFormatDefinition(DBFname, Database.Name, Cube.Name)
                        DateFormats.Save(DBFpath)
                    Catch ex As Exception
                        ' A failure only shows a message. Execution then continues to the Load
                        ' call below, which falls back to an in-memory definition.
                        MessageBox.Show("Can not create DTF folder. > Designer" & vbCrLf & vbCrLf & "DBFpath >" & DBFpath & vbCrLf & ex.Message.ToString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Else
                    Try

                        If Server.DisplayName.ToLower.EndsWith(".cub".ToLower) Then
                            Dim strServer() As String = Split(Server.DisplayName, "\", , CompareMethod.Binary)
                            If Not String.IsNullOrEmpty(strServer(strServer.Length - 1)) Then
                                DBFname = strServer(strServer.Length - 1).ToString
                                DBFname = Replace(DBFname, ".cub", "", , , CompareMethod.Binary)
                            End If
                        Else
                            If Server.DisplayName.ToUpper.StartsWith("ORACLE:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.ORACLE) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")
                            ElseIf Server.DisplayName.ToUpper.StartsWith("MONDRIAN:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MONDRIAN) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")
                            ElseIf Server.DisplayName.ToUpper.StartsWith("ESSBASE:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.ESSBASE) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")
                            ElseIf Server.DisplayName.ToUpper.StartsWith("TM1COGNOS:") Or (Server IsNot Nothing AndAlso Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.TM1) Then
                                DBFname = Replace(DBFname, "/", "[(€)]")
                                DBFname = Replace(DBFname, ":", "")
                                DBFname = Replace(DBFname, " ", "")
                                DBFname = Replace(DBFname, "=", "")

                            End If
                        End If
                        ' The existence check expects the file at DTF\key.database.cube.xml. For
                        ' example, the Sales cube in the Budget database of HOST\INST is
                        ' HOST.INST.Budget.Sales.xml.
                        If Not System.IO.File.Exists(DBFpath & "\" & DBFname & "." & Database.Name & "." & Cube.Name & ".xml") Then
                            DateFormats = New DateFormatDefinition(DBFname, Database.Name, Cube.Name)
                            DateFormats.Save(DBFpath)
                        End If
                    Catch ex As Exception
                        ' As in the other branch, an error here is reported and the constructor
                        ' continues on to the load.
                        MessageBox.Show("Can not create DTF definition file. >> Designer" & vbCrLf & vbCrLf & "DBFpath >" & DBFpath & vbCrLf & ex.Message.ToString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                End If
                ' Load runs after either branch and replaces any instance created above. When Load
                ' returns Nothing, an unsaved default definition for the same key is used instead,
                ' so on this path DateFormats is never left empty.
                DateFormats = DateFormatDefinition.Load(DBFname, Database.Name, Cube.Name)
                If DateFormats Is Nothing Then DateFormats = New DateFormatDefinition(DBFname, Database.Name, Cube.Name)

                ' These handlers are attached last. An exception anywhere above leaves title clicks
                ' and resizing unhandled.
                AddHandler SHTitle.Click, AddressOf Me.KlikNaLabel

                AddHandler ListViewControl.Resize, AddressOf Me.ListViewControl_Resize
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Reacts only for measure lists. The form is reached four Parent steps above CPParentForm,
        ''' and its handler is found by name with an (Object, EventArgs) signature. If measures are
        ''' in rows, the column handler is invoked, and the reverse; if neither flag is set, nothing
        ''' is invoked. Any failure along the way, such as a shorter parent chain or a non-form
        ''' ancestor, is swallowed by the empty Catch.
        ''' </summary>
        Protected Overridable Sub KlikNaLabel(sender As Object, e As EventArgs)
            Try
                If mvarDataType <> DataTypeEnum.MeasureData Then
                    Exit Sub
                End If

                Dim Roditelj As Form = Me.CPParentForm.Parent.Parent.Parent.Parent
                Dim metod As Reflection.MethodInfo = Nothing
                If CPParentForm.IsMeasureInRow = True Then

                    metod = Roditelj.GetType().GetMethod("OnMenuTGSMeasureInColumn", New Type() {GetType(Object), GetType(EventArgs)})

                Else
                    If CPParentForm.IsMeasureInColumn = True Then
                        metod = Roditelj.GetType().GetMethod("OnMenuTGSMeasureInRow", New Type() {GetType(Object), GetType(EventArgs)})

                    End If
                End If
                If Not metod Is Nothing Then
                    ' The control itself is passed as the sender, so the target handler sees this
                    ' list as the origin of the click.
                    metod.Invoke(Roditelj, New Object() {Me, EventArgs.Empty})
                End If

            Catch ex As Exception

            End Try

        End Sub

#Region "Datasource designer properties"

        ' Private variables to hold property values

        <Browsable(False)> Public Property DataType() As DataTypeEnum
            Get
                DataType = mvarDataType
            End Get
            Set(ByVal Value As DataTypeEnum)
                mvarDataType = Value
            End Set

        End Property

        <Browsable(False)> Public Property AllowDragDrop() As Boolean
            Get
                AllowDragDrop = mvarAllowDragDrop
            End Get
            Set(ByVal Value As Boolean)
                mvarAllowDragDrop = Value
            End Set
        End Property

        <Browsable(False)> Public Property PerformDragDrop() As Boolean
            Get
                PerformDragDrop = mvarPerformDragDrop
            End Get
            Set(ByVal Value As Boolean)
                mvarPerformDragDrop = Value
            End Set
        End Property

#End Region


        ''' <summary>
        ''' Server, Database and Cube have no cache; each call goes through the query designer's
        ''' current Cube, so they follow whatever that designer holds at the moment.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property Server() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server
            Get
                Return mvarQueryDesigner.Cube.Server
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property Database() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database
            Get
                Return mvarQueryDesigner.Cube.Database
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Get
                Return mvarQueryDesigner.Cube
            End Get
        End Property

        ''' <summary>
        ''' This returns the list view's own item collection, so adding or removing items here
        ''' changes the displayed list directly.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property DataItems() As ListView.ListViewItemCollection
            Get
                Return Me.ListViewControl.Items
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property SelectedItems() As ListView.SelectedListViewItemCollection
            Get
                Return Me.ListViewControl.SelectedItems
            End Get
        End Property

        Public Property CPParentForm() As FormQueryDesignerSource
            Get
                Return mvarCPParentForm
            End Get
            Set(value As FormQueryDesignerSource)
                mvarCPParentForm = value
            End Set
        End Property
        ''' <summary>
        ''' Reports True only when a parent form and its results source both exist and that source,
        ''' cast to CubePlayerTableSource, says its query is busy. A missing parent exits the
        ''' property, and a failed cast is swallowed; both yield the default False.
        ''' </summary>
        Public ReadOnly Property IsCPParentBusy As Boolean
            Get
                Try
                    If CPParentForm Is Nothing OrElse CPParentForm.CubePlayerResultsTableSource Is Nothing Then Exit Property

                    If CType(CPParentForm.CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then
                        Return True
                    End If

                Catch ex As Exception

                End Try
            End Get
        End Property
        ''' <summary>
        ''' Created on first access, so callers always get a collection rather than Nothing.
        ''' </summary>
        Public ReadOnly Property SetHierarchies() As CPStrings
            Get
                If mvarSetHierarchies Is Nothing Then mvarSetHierarchies = New CPStrings
                Return mvarSetHierarchies
            End Get
        End Property

        ''' <summary>
        ''' Same lazy creation as SetHierarchies, so the getter never returns Nothing.
        ''' </summary>
        Public ReadOnly Property OrganizeDimensions() As CPStrings
            Get
                If mvarOrganizeDimensions Is Nothing Then mvarOrganizeDimensions = New CPStrings
                Return mvarOrganizeDimensions
            End Get
        End Property

        ''' <summary>
        ''' Lazily created like the other collections. SetCPHierarchies can later replace the
        ''' instance held here.
        ''' </summary>
        Public ReadOnly Property CPHeirarchies() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchies
            Get
                If mvarCPHeirarchies Is Nothing Then mvarCPHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchies
                Return mvarCPHeirarchies
            End Get
        End Property

        ''' <summary>
        ''' The currently held collection is emptied first, creating one if none exists yet, and
        ''' then the reference is swapped to the argument. If the argument is the very instance
        ''' already held, it therefore arrives empty. The toolbar image follows the generate flag,
        ''' but only when the menu item exists.
        ''' </summary>
        Friend Sub SetCPHierarchies(ByRef MyCPHeirarchies As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchies, ByVal MyUseGenerate As Boolean)
            CPHeirarchies.Clear()

            mvarCPHeirarchies = MyCPHeirarchies
            If MenuUseGenerate IsNot Nothing Then
                MenuUseGenerate.Checked = MyUseGenerate

                If MenuUseGenerate.Checked Then
                    ToolButtonOrganize.Image = ImageList16.Images.Item(ImageListMap16.Generate)
                Else
                    ToolButtonOrganize.Image = ImageList16.Images.Item(ImageListMap16.ChooseDimension)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Flattens a unique name to dotted form. For example, [Time].[Year].&amp;[2020] becomes
        ''' [Time.Year].&amp;[2020], then [Time.Year.2020], and finally Time.Year.2020 once the
        ''' outer brackets are trimmed. An empty string comes back unchanged.
        ''' </summary>
        Private Function PrepareNameWithoutBRackets(ByVal munique As String) As String
            Dim result As String = munique
            If result.Contains("].[") Then result = result.Replace("].[", ".")
            If result.Contains("].&[") Then result = result.Replace("].&[", ".")
            If result.StartsWith("[") Then result = result.Substring(1, result.Length - 1)
            If result.EndsWith("]") Then result = result.Substring(0, result.Length - 1)
            Return result
        End Function

        ''' <summary>
        ''' Returns only the last segment of a name. For example, [Time].[Year].&amp;[2020] splits
        ''' on ].[ to Year].&amp;[2020], then on ].&amp;[ to 2020], and is trimmed to 2020. A name
        ''' without a trailing bracket is split on dots instead, so Time.Year gives Year.
        ''' </summary>
        Private Function PrepareJustNameWithoutBRackets(ByVal munique As String) As String
            Dim parts() As String
            Dim keyParts() As String
            Dim result As String = munique
            ' This marker temporarily stands in for the escaped ]] sequence, so a doubled bracket
            ' inside a name is not taken as a separator or closing bracket. For example, [A]]B]
            ' yields A]]B, with the doubled bracket restored rather than reduced to one.
            Dim placeholder As String = "|€€|\\\|€|\|€|€!"
            result = result.Replace("]]", placeholder)
            If result.EndsWith("]") Then
                If result.Contains("].[") Then
                    parts = Split(result, "].[", , CompareMethod.Binary)
                    If parts.Length > 0 Then result = parts(parts.Length - 1)
                End If
                If result.Contains("].&[") Then
                    keyParts = Split(result, "].&[", , CompareMethod.Binary)
                    If keyParts.Length > 0 Then result = keyParts(keyParts.Length - 1)
                End If
                If result.StartsWith("[") Then result = result.Substring(1, result.Length - 1)
                If result.EndsWith("]") Then result = result.Substring(0, result.Length - 1)
            Else
                If result.Contains(".") Then
                    parts = Split(result, ".", , CompareMethod.Binary)
                    If parts.Length > 0 Then result = parts(parts.Length - 1)
                End If
            End If
            result = result.Replace(placeholder, "]]")
            Return result
        End Function

        ''' <summary>
        ''' Joins the with-member items with a vertical bar and drops the trailing bar. For example,
        ''' A and B give A|B. A missing or empty collection gives an empty string.
        ''' </summary>
        Private ReadOnly Property WITH_RELATED_STRING() As String
            Get
                Dim result As String = ""
                If withMemberCollection IsNot Nothing AndAlso withMemberCollection.Count > 0 Then
                    For Each item As String In withMemberCollection
                        result = result & item & "|"
                    Next
                    If result.Length > 1 Then result = result.Substring(0, result.Length - 1)
                End If
                Return result
            End Get
        End Property

        Public Sub WithmemberExpressionDefinition(ByVal sender As Object, ByVal extracted_WITH_STRING As String, ByVal extracted_WITH_MEMBER_STRING As String, ByVal extracted_FORMAT_STRING As String, ByVal extracted_SOLVE_ORDER As String, ByVal extracted_WITH_RELATED_STRING As String, ByVal withMemberCollection As CPStrings, ByVal type As String)
            Dim expressionResult As String = ""
        End Sub

        ''' <summary>
        ''' Asks the form seven Parent steps up for the named method, by reflection, and passes it
        ''' the unique name and the designer's current MDX command. The method's string result is
        ''' returned. Nothing is returned when that ancestor is missing.
        ''' </summary>
        Private Function ExtractWithMemberExpression_Expression(ByVal uniquename As String) As String
            Dim fo As Form = Me.FindForm()

            Dim parentc1 As Form = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent
            If parentc1 Is Nothing Then
                Return Nothing
            Else
                Dim metod As Reflection.MethodInfo = parentc1.GetType().GetMethod("ExtractWithMemberExpression_Expression")
                Return CStr(metod.Invoke(parentc1, New Object() {uniquename, mvarQueryDesigner.MdxCommand}))
            End If
        End Function


    End Class

End Namespace
