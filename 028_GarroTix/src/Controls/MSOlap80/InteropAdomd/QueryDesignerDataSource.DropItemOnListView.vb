' Turns an object dropped on one of the query designer's axis lists (rows, columns, filter or
' measures) into one or more list items. A dropped path string is read as an XML export, its
' server, database and cube are compared with the current connection, and it is rebuilt as a local
' member, named set, local set or measure, after which it follows the same path as any other
' dropped object. The object then goes through CloneObject and is dispatched on its exact runtime
' type to choose an icon, caption and checked state before AddListItem stores it.
' Duplicate-hierarchy checks read the CPHeirarchies lists of the sibling axis lists held by the
' parent form. BlocCheckedChange is raised at the start of the drop and lowered at the single
' EndOfDrop label, which every abort and the normal end reach.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser


Imports System.Xml
Imports System.IO
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CommandGroupHierarchy
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView


    ''' <summary>
    ''' Adds a dropped object to this axis list. A String is treated as a file path, and files
    ''' ending in .member-cfg, .namedset-cfg, .localset-cfg or .measure-cfg are first turned into a
    ''' local object. Each object is then cloned and added with an icon chosen by its exact type.
    ''' MyFireEvent = False adds the item without raising PropertyChanged or selecting it.
    ''' </summary>
    Public Overloads Sub DropItemOnListView(ByVal MyDataObject As Object, Optional ByVal MyFireEvent As Boolean = True)

        ' GetType is called on the dropped object before any check, so a Nothing drop throws here,
        ' before BlocCheckedChange is raised and before any list or form state is read. Every file
        ' branch later overwrites this variable, because the dispatch at the end tests it and not
        ' the object.
        Dim MyDataType As Type = MyDataObject.GetType
        ' The four axis sources are taken from the parent form's own properties.
        ' QueryDesignerDataSource is a class, so these variables point at the live sibling lists,
        ' and their CPHeirarchies are read as they stand at the moment of the drop.
        Dim MyRowDataSource As QueryDesignerDataSource
        Dim MyColumnDataSource As QueryDesignerDataSource
        Dim MyMeasureDataSource As QueryDesignerDataSource
        Dim MyFilterDataSource As QueryDesignerDataSource
        ' MyNoneDataSource points at the same list as one of the four variables above, picked by
        ' this list's DataType. A DataType outside the four listed values leaves it Nothing, so
        ' such a list never gets the same-axis pass and a match on its own axis is reported as a
        ' conflict.
        Dim MyNoneDataSource As QueryDesignerDataSource
        ' These are the current server, database and cube names, which each imported file must
        ' match or the user must accept.
        Dim ImportServerName As String = Server.NetworkName
        Dim ImportCubeName As String = Cube.Name
        Dim ImportDBName As String = Database.Name
        ' These three receive the server, database and cube names read from an imported file. They
        ' stay empty for every drop that is not a file and are only compared inside the file
        ' branches.
        Dim ImportServer As String = ""
        Dim ImportDB As String = ""
        Dim ImportCube As String = ""
        ' The other axis lists are taken from the parent form. Any failure here is swallowed, and
        ' a source left as Nothing has its duplicate check skipped below.
        If Not (CPParentForm Is Nothing) Then
            Try
                ' The assignment converts CPParentForm to the concrete designer form type. If that
                ' conversion or any property read fails, the empty Catch leaves every source that
                ' was not yet set as Nothing, so later duplicate checks run against fewer axes or
                ' none at all.
                Dim MyParentForm As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource = CPParentForm
                ' Each sibling is copied only when the form returns a list for it. A form that
                ' has, for example, no filter list leaves MyFilterDataSource as Nothing, and the
                ' filter check is then passed over for every kind of file.
                If Not (MyParentForm.RowDataSource Is Nothing) Then
                    MyRowDataSource = MyParentForm.RowDataSource
                End If
                If Not (MyParentForm.ColumnDataSource Is Nothing) Then
                    MyColumnDataSource = MyParentForm.ColumnDataSource
                End If
                If Not (MyParentForm.MeasureDataSource Is Nothing) Then
                    MyMeasureDataSource = MyParentForm.MeasureDataSource
                End If
                If Not (MyParentForm.FilterDataSource Is Nothing) Then
                    MyFilterDataSource = MyParentForm.FilterDataSource
                End If
                ' MyNoneDataSource is the source for this list's own axis. A hierarchy that is
                ' already on this axis is allowed, and the checks below jump past the other axes.
                ' The same hierarchy on any other axis rejects the drop.
                If Me.DataType = DataTypeEnum.RowData Then
                    MyNoneDataSource = MyParentForm.RowDataSource
                ElseIf Me.DataType = DataTypeEnum.ColumnData Then
                    MyNoneDataSource = MyParentForm.ColumnDataSource
                ElseIf Me.DataType = DataTypeEnum.FilterData Then
                    MyNoneDataSource = MyParentForm.FilterDataSource
                ElseIf Me.DataType = DataTypeEnum.MeasureData Then
                    MyNoneDataSource = MyParentForm.MeasureDataSource
                End If
            Catch ex As Exception

            End Try
        End If
        ' The flag stays set for the whole drop and is cleared at EndOfDrop. Every early exit uses
        ' GoTo EndOfDrop so that the reset is not skipped.
        Me.BlocCheckedChange = True
        ' For a string with any other extension, MyDataType stays String, Case Else is reached and
        ' nothing is added.
        If MyDataType Is GetType(String) Then
            ' This conversion from Object is reached only when the runtime type is exactly String,
            ' so it cannot fail for type reasons.
            Dim MyStringDrop As String = MyDataObject
            ' FileInfo only parses the path; the file itself is not opened until Doc.Load in a
            ' branch. A path that does not exist therefore passes this step and fails later inside
            ' that branch's Try.
            Dim FileName As FileInfo = New FileInfo(MyStringDrop)
            ' The extension includes the dot and is lower-cased. "Sales.Member-CFG" gives
            ' ".member-cfg".
            Dim FileType As String = FileName.Extension.ToLower

            ' Each extension fixes a root element name, Member, NamedSet, Set or Measure, that
            ' every XPath in its branch begins with. A file of the right extension but with a
            ' different root makes the first SelectSingleNode return Nothing, and the import stops
            ' there.
            If FileType = ".member-cfg".ToLower Then
                Try
                    ' Members and sets cannot go on the measure list. The .measure-cfg branch
                    ' below enforces the reverse.
                    If Me.DataType = DataTypeEnum.MeasureData Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_CANNOT_ADD_NON_MEASURE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        GoTo EndOfDrop
                    Else
                        Dim Doc As New XmlDocument
                        ' With no resolver, references to external entities or DTDs in the file
                        ' are not fetched while loading.
                        Doc.XmlResolver = Nothing
                        ' Load reads and parses the whole file. Malformed XML throws, and the
                        ' outer Catch of this branch shows the parser's message while MyDataObject
                        ' still holds the path string.
                        Doc.Load(MyStringDrop)
                        ' SelectSingleNode returns Nothing for a missing element, so reading
                        ' InnerText then throws. The Catch below shows the message and leaves
                        ' MyDataObject as the path string, so no item is added.
                        ImportServer = Doc.SelectSingleNode("/Member/Server").InnerText
                        ImportDB = Doc.SelectSingleNode("/Member/Database").InnerText
                        ImportCube = Doc.SelectSingleNode("/Member/Cube").InnerText
                        ' The names are compared case-insensitively, so "SALES" matches "Sales".
                        ' All three comparisons are evaluated. On a mismatch ServerDBCube asks the
                        ' user, and only a No answer aborts; any other answer imports into the
                        ' current cube.
                        If ImportCube.ToUpper <> ImportCubeName.ToUpper Or ImportDB.ToUpper <> ImportDBName.ToUpper Or ImportServer.ToUpper <> ImportServerName.ToUpper Then
                            ' The current server, database and cube are passed first and the
                            ' imported ones after them, so the dialog can show both sets of names
                            ' side by side.
                            If ServerDBCube(ImportServerName, ImportDBName, ImportCubeName, ImportServer, ImportDB, ImportCube) = DialogResult.No Then
                                GoTo EndOfDrop
                            End If
                        End If
                        ' The parent member is looked up by unique name in the current cube. It
                        ' can be missing when the file comes from a different cube that the user
                        ' accepted above.
                        Dim zstrMju As String = Doc.SelectSingleNode("/Member/ParentMember").InnerText
                        Dim PMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Cube.MemberFromUniqueName(zstrMju)
                        If PMember Is Nothing Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_LOCAL_MEMBER_NO_PARENT & "." & vbCrLf & _
                                                My.Resources.CubePlayerLocalization.Z0038_LOCAL_MEMBER_FAILED_TO_CREATE & "." & vbCrLf & _
                                                My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            GoTo EndOfDrop
                        End If
                        Dim zstrDisplayName As String = Doc.SelectSingleNode("/Member/DisplayName").InnerText
                        ' The constructor takes the resolved parent member, which is why this step
                        ' has to follow the lookup and its Nothing check above.
                        Dim LocMem As New LocalCalculatedMember(PMember)
                        If LocMem Is Nothing Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_LOCAL_MEMBER_FAILED_TO_CREATE & "." & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            GoTo EndOfDrop
                        End If
                        ' A member file names no hierarchy of its own. The hierarchy used for
                        ' every duplicate check below comes from the parent member found in the
                        ' current cube, so a parent from an unexpected hierarchy changes which
                        ' axis conflicts are reported.
                        Dim Hei As Heirarchy = PMember.Heirarchy
                        If Hei Is Nothing Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_FAILED_TO_DETECT_HIERARCHY & _
                                            ":" & vbCrLf & vbCrLf & _
                                            "          " & zstrMju & vbCrLf & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0037_FAILED_TO_DETECT_HIERARCHY_1 & "." & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            GoTo EndOfDrop
                        End If
                        ' The own axis is checked first. Its source is also one of the four
                        ' per-axis sources, so checking it later would raise the "already in"
                        ' warning for this very list. After it, columns, filter, measures and rows
                        ' are checked in that order, and the first match aborts the drop with that
                        ' axis's message.
                        If Not (MyNoneDataSource Is Nothing) Then
                            ' Unique names are compared with plain = here, not with ToUpper as in
                            ' the server, database and cube test, so this match depends on both
                            ' sides spelling the hierarchy name the same way.
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            ' An empty CPHeirarchies makes this loop run zero times, and the drop
                            ' then falls through to the column check with no same-axis pass.
                            For k = 0 To MyNoneDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyNoneDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    GoTo MemberChecked
                                End If
                            Next
                        End If
                        ' Reaching this block means the hierarchy was not found on this list's own
                        ' axis. The column list is scanned even when this list is itself the
                        ' column list, but in that case the own-axis loop has already jumped past
                        ' it on a match.
                        If Not (MyColumnDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyColumnDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyColumnDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    ' The warning names the axis where the hierarchy already sits,
                                    ' and the drop ends with nothing added and no PropertyChanged
                                    ' event.
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_COLS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If
                        If Not (MyFilterDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyFilterDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyFilterDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_FILTER, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If
                        If Not (MyMeasureDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyMeasureDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyMeasureDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_MEASURE, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If
                        If Not (MyRowDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyRowDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyRowDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_ROWS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If

' Both the jump from the own-axis check and a clean pass through all four sibling checks arrive
' here, so the member is built only after the hierarchy is known not to sit on another axis.
MemberChecked:
                        ' The unique name is the parent unique name plus the display name in
                        ' brackets. Example: parent "[Product].[All]" and display "Bikes" give
                        ' "[Product].[All].[Bikes]".
                        LocMem.UniqueName = zstrMju & ".[" & zstrDisplayName & "]"
                        ' Caption and Name hold the display name alone. The LocalCalculatedMember
                        ' case of the dispatch shows Name, so the list shows "Bikes" rather than
                        ' the full "[Product].[All].[Bikes]".
                        LocMem.Caption = zstrDisplayName
                        LocMem.Name = LocMem.Caption
                        ' MdxCommand is copied word for word as the member's expression. Nothing
                        ' in this branch parses or checks it, so a broken expression is only found
                        ' when the member is used.
                        LocMem.Expression = Doc.SelectSingleNode("/Member/MdxCommand").InnerText
                        ' Imported members, named sets and local sets are all flagged as master
                        ' catalog objects rather than designer-local ones. The imported measure
                        ' below is flagged the other way.
                        LocMem.IsItDesignerLocalObject = False
                        LocMem.IsItMasterCatalogObject = True
                        ' MyDataType must be reassigned as well as MyDataObject, because the
                        ' Select below dispatches on MyDataType. Without it the new object would
                        ' still be treated as a String and dropped.
                        MyDataObject = LocMem
                        MyDataType = LocMem.GetType

                    End If
                Catch ex As Exception
                    ' This Catch covers every failure in the member branch before MyDataObject is
                    ' replaced, so a member whose XML throws is reported with the exception text
                    ' and is not added. GoTo EndOfDrop from inside the Try leaves the block, which
                    ' VB allows for a label outside it.
                    MessageBox.Show(ex.Message)
                End Try
            ElseIf FileType = ".namedset-cfg".ToLower Then
                Try
                    If Me.DataType = DataTypeEnum.MeasureData Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_CANNOT_ADD_NON_MEASURE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        GoTo EndOfDrop
                    Else
                        Dim Doc As New XmlDocument
                        Doc.XmlResolver = Nothing
                        Doc.Load(MyStringDrop)
                        ImportServer = Doc.SelectSingleNode("/NamedSet/Server").InnerText
                        ImportDB = Doc.SelectSingleNode("/NamedSet/Database").InnerText
                        ImportCube = Doc.SelectSingleNode("/NamedSet/Cube").InnerText
                        If ImportCube.ToUpper <> ImportCubeName.ToUpper Or ImportDB.ToUpper <> ImportDBName.ToUpper Or ImportServer.ToUpper <> ImportServerName.ToUpper Then
                            If ServerDBCube(ImportServerName, ImportDBName, ImportCubeName, ImportServer, ImportDB, ImportCube) = DialogResult.No Then
                                GoTo EndOfDrop
                            End If
                        End If

                        Dim MyDimensionArray() As String
                        Dim ImportDimension As String = ""
                        Dim ExportDimension As String = ""
                        Dim FindHeirarchy As Boolean = False
                        Dim FindGroup As Boolean = False
                        Dim TempDimension As Dimension = Nothing
                        Dim TempHeirarchy As Heirarchy = Nothing
                        Dim TempLevel As Level = Nothing
                        Dim FindTempGr As NamedSetGroup = Nothing
                        ' CreateNamedSet is only assigned inside the inner Try. That is why its
                        ' Catch ends the drop at once instead of falling through to the
                        ' reassignment after it, which would otherwise pass an unset or partly
                        ' built set on.
                        Dim CreateNamedSet As NamedSet
                        Try
                            ' Imported named sets go into a user group called "CPTemp". The group
                            ' is found by a case-insensitive name match and is created only when
                            ' absent, so repeated imports share one group.
                            If FindTempGr Is Nothing Then
                                Dim gr As NamedSetGroup
                                For Each gr In Me.Cube.UserNamedSetGroups
                                    If gr.Name.ToUpper = "CPTemp".ToUpper Then
                                        FindTempGr = gr
                                        FindGroup = True
                                        Exit For
                                    End If
                                Next
                                If FindGroup = False Then
                                    ' The return value of CreateNamedSetGroup is used directly. If
                                    ' it comes back as Nothing, the check that follows shows the
                                    ' group error and aborts the import.
                                    FindTempGr = Me.Cube.CreateNamedSetGroup("CPTemp")
                                End If
                            End If
                            If FindTempGr Is Nothing Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_NAMED_SET_NOT_CREATE_GROUP & "." & vbCrLf & _
                                                My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                GoTo EndOfDrop
                            End If
                            ' Construction needs the group, so it comes after the group lookup,
                            ' the creation and the Nothing check.
                            CreateNamedSet = New NamedSet(FindTempGr)

                            ' The Dimensions element holds bracketed hierarchy unique names joined
                            ' by commas. Replacing "],[" splits only between names, so a comma
                            ' inside a bracketed name survives. Example:
                            ' "[Date].[Year],[Product].[Cat]" becomes "[Date].[Year]" and
                            ' "[Product].[Cat]".
                            ImportDimension = Doc.SelectSingleNode("/NamedSet/Dimensions").InnerText
                            ExportDimension = ImportDimension
                            ImportDimension = Replace(ImportDimension, "],[", "]|[")
                            MyDimensionArray = Split(ImportDimension, "|")
                            ' The set's own Heirarchy gets the raw, unsplit Dimensions text as its
                            ' unique name. For a set that spans two hierarchies it holds both
                            ' names joined by a comma, for example
                            ' "[Date].[Year],[Product].[Cat]".
                            CreateNamedSet.Heirarchy.UniqueName = Doc.SelectSingleNode("/NamedSet/Dimensions").InnerText
                            ' The set's unique name is the display name in brackets with no
                            ' hierarchy prefix. A display name of "Top Ten" gives "[Top Ten]", and
                            ' Caption and Name get "Top Ten".
                            CreateNamedSet.UniqueName = "[" & Doc.SelectSingleNode("/NamedSet/DisplayName").InnerText & "]"

                            CreateNamedSet.Caption = Doc.SelectSingleNode("/NamedSet/DisplayName").InnerText
                            CreateNamedSet.Name = CreateNamedSet.Caption

                            ' SetExpression is the file's MDX text as it stands. As with members,
                            ' nothing here checks it.
                            CreateNamedSet.SetExpression = Doc.SelectSingleNode("/NamedSet/MdxCommand").InnerText
                            CreateNamedSet.IsItDesignerLocalObject = False
                            CreateNamedSet.IsItMasterCatalogObject = True

                            Dim h As Integer = 0
                            Dim j As Integer = 0
                            Dim BlokResult As Boolean = False
                            ' Each name is compared case-insensitively with every hierarchy of
                            ' every dimension, and the first match is added. A name with no match
                            ' is left out of Heirarchies, but the loop below still keeps it in
                            ' DimensionNames and SetDimensions.
                            For j = 0 To MyDimensionArray.Length - 1
                                BlokResult = False
                                ' A dimension with no hierarchies is passed over by the Count
                                ' test. The For Each over its Heirarchies would also run zero
                                ' times for it.
                                For Each TempDimension In Me.Cube.Dimensions
                                    If TempDimension.Heirarchies.Count > 0 Then
                                        For Each TempHeirarchy In TempDimension.Heirarchies
                                            ' ToUpper on both sides means "[date].[year]" in the
                                            ' file matches "[Date].[Year]" in the cube.
                                            If TempHeirarchy.UniqueName.ToUpper = MyDimensionArray(j).ToUpper Then
                                                ' Add is called once per matching name with no
                                                ' Contains test. A name listed twice in the file
                                                ' therefore adds the same hierarchy twice, and each
                                                ' copy is checked against the axes below.
                                                CreateNamedSet.Heirarchies.Add(TempHeirarchy)
                                                FindHeirarchy = True
                                                BlokResult = True
                                                Exit For
                                            End If
                                        Next
                                        If BlokResult = True Then
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                            ' This rejoins the split names with ",". With the example above,
                            ' SetDimensions becomes "[Date].[Year],[Product].[Cat]" again.
                            For h = 0 To MyDimensionArray.Length - 1
                                CreateNamedSet.DimensionNames.Add(MyDimensionArray(h).ToString)
                                ' The first name starts SetDimensions and each later one is added
                                ' after a comma, so the result never begins with a comma. A
                                ' single-name file leaves SetDimensions as that one name.
                                If h = 0 Then
                                    CreateNamedSet.SetDimensions = MyDimensionArray(h).ToString
                                Else
                                    CreateNamedSet.SetDimensions &= "," & MyDimensionArray(h).ToString
                                End If
                            Next

                            ' At least one name must resolve to a hierarchy of the current cube,
                            ' or the import is aborted.
                            If Not (CreateNamedSet.Heirarchies Is Nothing) Then
                                ' Count is never negative, so this test means that no name from
                                ' the file matched any hierarchy of the current cube.
                                If CreateNamedSet.Heirarchies.Count <= 0 Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_NAMED_SET_HIERARCHY_CAN_NOT_DETECT & "." & vbCrLf & _
                                                    My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    GoTo EndOfDrop
                                End If
                            Else
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_NAMED_SET_HIERARCHY_CAN_NOT_DETECT & "." & vbCrLf & _
                                               My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                GoTo EndOfDrop
                            End If
                            ' A set spanning more than one hierarchy is rejected if any of them is
                            ' already on this axis, and the message shows the hierarchy count. A
                            ' single-hierarchy set already on this axis skips all remaining
                            ' checks. Each hierarchy must also be absent from every other axis.
                            Dim HeiTemp As Heirarchy
                            For Each HeiTemp In CreateNamedSet.Heirarchies
                                ' The own-axis test runs first for each hierarchy, so a hierarchy
                                ' that sits on this list never reaches the sibling-axis warnings
                                ' for itself.
                                If Not (MyNoneDataSource Is Nothing) Then
                                    Dim k As Integer
                                    Dim Hei1 As Heirarchy
                                    For k = 0 To MyNoneDataSource.CPHeirarchies.Count - 1
                                        Hei1 = MyNoneDataSource.CPHeirarchies(k).Heirarchy
                                        If HeiTemp.UniqueName = Hei1.UniqueName Then
                                            ' Example: a set spanning two hierarchies, the first
                                            ' of which is already on this list, shows the count
                                            ' message with 2 and that hierarchy's unique name,
                                            ' then stops without adding anything.
                                            If CreateNamedSet.Heirarchies.Count > 1 Then
                                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_NAMED_SET_HIERARCHY_COUNT & ": " & CreateNamedSet.Heirarchies.Count.ToString & vbCrLf & vbCrLf & _
                                                                My.Resources.CubePlayerLocalization.Z0037_NAMED_SET_HIERARCHY_COUNT_1 & vbCrLf & "          " & HeiTemp.UniqueName & vbCrLf & _
                                                                My.Resources.CubePlayerLocalization.Z0037_NAMED_SET_HIERARCHY_COUNT_2 & "." & vbCrLf & vbCrLf & _
                                                                My.Resources.CubePlayerLocalization.Z0037_NAMED_SET_HIERARCHY_COUNT_3 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                GoTo EndOfDrop
                                            End If
                                            GoTo ClosetLabelTest
                                        End If
                                    Next
                                End If
                                ' Each sibling check runs once per hierarchy of the set. A set
                                ' spanning [Date] and [Product] is rejected if either of them sits
                                ' on the column, filter, measure or row list.
                                If Not (MyColumnDataSource Is Nothing) Then
                                    Dim k As Integer
                                    Dim Hei1 As Heirarchy
                                    For k = 0 To MyColumnDataSource.CPHeirarchies.Count - 1
                                        Hei1 = MyColumnDataSource.CPHeirarchies(k).Heirarchy
                                        If HeiTemp.UniqueName = Hei1.UniqueName Then
                                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_COLS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            GoTo EndOfDrop
                                        End If
                                    Next
                                End If
                                If Not (MyFilterDataSource Is Nothing) Then
                                    Dim k As Integer
                                    Dim Hei1 As Heirarchy
                                    For k = 0 To MyFilterDataSource.CPHeirarchies.Count - 1
                                        Hei1 = MyFilterDataSource.CPHeirarchies(k).Heirarchy
                                        If HeiTemp.UniqueName = Hei1.UniqueName Then
                                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_FILTER, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            GoTo EndOfDrop
                                        End If
                                    Next
                                End If
                                If Not (MyMeasureDataSource Is Nothing) Then
                                    Dim k As Integer
                                    Dim Hei1 As Heirarchy
                                    For k = 0 To MyMeasureDataSource.CPHeirarchies.Count - 1
                                        Hei1 = MyMeasureDataSource.CPHeirarchies(k).Heirarchy
                                        If HeiTemp.UniqueName = Hei1.UniqueName Then
                                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_MEASURE, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            GoTo EndOfDrop
                                        End If
                                    Next
                                End If
                                If Not (MyRowDataSource Is Nothing) Then
                                    Dim k As Integer
                                    Dim Hei1 As Heirarchy
                                    For k = 0 To MyRowDataSource.CPHeirarchies.Count - 1
                                        Hei1 = MyRowDataSource.CPHeirarchies(k).Heirarchy
                                        If HeiTemp.UniqueName = Hei1.UniqueName Then
                                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_ROWS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            GoTo EndOfDrop
                                        End If
                                    Next
                                End If
                            Next
' The loop ending normally and the same-axis jump both arrive here, and control goes on to hand
' the finished set to the dispatch.
ClosetLabelTest:
                            Dim ImportCountSet As Integer = 0
                        Catch ex As Exception
                            ' Any failure while building or checking the named set is reported
                            ' with its message and ends the drop, so a partly built set is never
                            ' added.
                            MessageBox.Show(ex.Message)
                            GoTo EndOfDrop
                        End Try
                        ' The set replaces the path string only after group creation, hierarchy
                        ' resolution and every axis check have passed.
                        MyDataObject = CreateNamedSet
                        MyDataType = CreateNamedSet.GetType
                    End If
                Catch ex As Exception
                    ' The outer Catch covers the loading and the server, database and cube check
                    ' that come before the inner Try.
                    MessageBox.Show(ex.Message)
                End Try
            ElseIf FileType = ".localset-cfg".ToLower Then
                Try
                    If Me.DataType = DataTypeEnum.MeasureData Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_CANNOT_ADD_NON_MEASURE & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        GoTo EndOfDrop
                    Else
                        Dim Doc As New XmlDocument
                        Doc.XmlResolver = Nothing
                        Doc.Load(MyStringDrop)
                        ImportServer = Doc.SelectSingleNode("/Set/Server").InnerText
                        ImportDB = Doc.SelectSingleNode("/Set/Database").InnerText
                        ImportCube = Doc.SelectSingleNode("/Set/Cube").InnerText
                        If ImportCube.ToUpper <> ImportCubeName.ToUpper Or ImportDB.ToUpper <> ImportDBName.ToUpper Or ImportServer.ToUpper <> ImportServerName.ToUpper Then
                            If ServerDBCube(ImportServerName, ImportDBName, ImportCubeName, ImportServer, ImportDB, ImportCube) = DialogResult.No Then
                                GoTo EndOfDrop
                            End If
                        End If
                        ' Dimension and Hierarchy are bare names without brackets; the lookup
                        ' below adds the brackets and the dot between them.
                        Dim ImportDimension As String = Doc.SelectSingleNode("/Set/Dimension").InnerText
                        Dim ImportHeirarchy As String = Doc.SelectSingleNode("/Set/Hierarchy").InnerText

                        ' Example: Dimension "Date" and Hierarchy "Calendar" give the lookup name
                        ' "[Date].[Calendar]", which is also what the error message shows when the
                        ' lookup fails.
                        Dim Hei As Heirarchy = Cube.HeirarchyFromUniqueName("[" & ImportDimension & "].[" & ImportHeirarchy & "]")
                        If Hei Is Nothing Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_FAILED_TO_DETECT_HIERARCHY & ":" & vbCrLf & _
                                            vbCrLf & "          [" & ImportDimension & "].[" & ImportHeirarchy & "]" & vbCrLf & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0037_FAILED_TO_DETECT_HIERARCHY_1 & "." & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            GoTo EndOfDrop
                        End If
                        ' These checks follow the member branch: the own axis first, then columns,
                        ' filter, measures and rows, with the first match on another axis ending
                        ' the drop.
                        If Not (MyNoneDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyNoneDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyNoneDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    GoTo LocalSetChecked
                                End If
                            Next
                        End If
                        If Not (MyColumnDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyColumnDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyColumnDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_COLS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If
                        If Not (MyFilterDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyFilterDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyFilterDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_FILTER, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If
                        If Not (MyMeasureDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyMeasureDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyMeasureDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_MEASURE, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If
                        If Not (MyRowDataSource Is Nothing) Then
                            Dim k As Integer
                            Dim Hei1 As Heirarchy
                            For k = 0 To MyRowDataSource.CPHeirarchies.Count - 1
                                Hei1 = MyRowDataSource.CPHeirarchies(k).Heirarchy
                                If Hei.UniqueName = Hei1.UniqueName Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0037_ALREADY_IN_ROWS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    GoTo EndOfDrop
                                End If
                            Next
                        End If

' Reached after a clean pass through the sibling checks or after finding the hierarchy already on
' this list's own axis.
LocalSetChecked:
                        ' The local set is built on the hierarchy resolved from the file, so it
                        ' has to follow the lookup that aborts on Nothing.
                        Dim CreateLocalSet As LocalCalculatedSet = New LocalCalculatedSet(Hei)
                        If CreateLocalSet Is Nothing Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_LOCAL_SET_FAILED & "." & vbCrLf & _
                                            My.Resources.CubePlayerLocalization.Z0037_IMPORT_ABORTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            GoTo EndOfDrop
                        End If
                        ' DisplayName is read three times. Caption and Name get it bare and
                        ' UniqueName gets it in brackets, so "Key Items" gives "[Key Items]".
                        CreateLocalSet.Caption = Doc.SelectSingleNode("/Set/DisplayName").InnerText
                        CreateLocalSet.Name = Doc.SelectSingleNode("/Set/DisplayName").InnerText
                        CreateLocalSet.UniqueName = "[" & Doc.SelectSingleNode("/Set/DisplayName").InnerText & "]"
                        CreateLocalSet.Expression = Doc.SelectSingleNode("/Set/MdxCommand").InnerText
                        CreateLocalSet.IsItDesignerLocalObject = False
                        CreateLocalSet.IsItMasterCatalogObject = True
                        MyDataObject = CreateLocalSet
                        MyDataType = CreateLocalSet.GetType
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            ElseIf FileType = ".measure-cfg".ToLower Then
                Try
                    ' Measure files are accepted only on the measure list.
                    If False = (Me.DataType = DataTypeEnum.MeasureData) Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0038_MEASURES_TO_MEASURES_ONLY & "." _
                                    , "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        GoTo EndOfDrop
                    End If

                    Dim measureHUn As String = ""
                    Dim Doc As New XmlDocument
                    Doc.XmlResolver = Nothing
                    Doc.Load(MyStringDrop)
                    ImportServer = Doc.SelectSingleNode("/Measure/Server").InnerText
                    ImportDB = Doc.SelectSingleNode("/Measure/Database").InnerText
                    ImportCube = Doc.SelectSingleNode("/Measure/Cube").InnerText
                    If ImportCube.ToUpper <> ImportCubeName.ToUpper Or ImportDB.ToUpper <> ImportDBName.ToUpper Or ImportServer.ToUpper <> ImportServerName.ToUpper Then
                        If ServerDBCube(ImportServerName, ImportDBName, ImportCubeName, ImportServer, ImportDB, ImportCube) = DialogResult.No Then
                            GoTo EndOfDrop
                        End If
                    End If

                    Dim CubeImport As String = ""
                    Dim DimensionImport As String = ""
                    Dim HeirarchyImport As String = ""
                    Dim LevelImport As Level = Nothing

                    Dim MeasureScopeImport As String = ""
                    Dim MeasureGroupImport As String = ""
                    Dim MeasureParserImport As ParserObject = Nothing
                    Dim MeasureCstImport As Boolean = True
                    Dim MeasureIsInCubeImport As Boolean = False
                    Dim MeasurFolderImport As String = "Default group"
                    ' DisplayName is read before any measure-level work, so a file without that
                    ' element fails into the Catch before the [Measures] hierarchy is touched.
                    Dim MeasureImport As String = Doc.SelectSingleNode("/Measure/DisplayName").InnerText
                    ' The import needs the first level of the [Measures] hierarchy. If its unique
                    ' name is empty or does not resolve to a level, the drop ends without a
                    ' message.
                    Dim MeasuresHeirarchy As Heirarchy = Cube.HeirarchyFromUniqueName("[Measures]")
                    HeirarchyImport = MeasuresHeirarchy.Levels(0).UniqueName
                    If HeirarchyImport = "" Then
                        GoTo EndOfDrop
                    End If
                    Dim FindMeasure As Measure = Nothing
                    ' The level is looked up again from its own unique name to obtain the Level
                    ' object whose measure groups the steps below search and create.
                    LevelImport = Cube.LevelFromUniqueName(HeirarchyImport)
                    If LevelImport Is Nothing Then
                        GoTo EndOfDrop
                    End If
                    If Not (MeasureScopeImport = "[Measures].[MeasuresLevel].[" & MeasurFolderImport & "]") Then
                        FindMeasure = LevelImport.MeasureFromMeasureGroupUniqueName(MeasureGroupImport, MeasureScopeImport)
                        If Not (FindMeasure Is Nothing) AndAlso FindMeasure.MeasureScope = MeasureScopeEnum.Session Then
                            MeasureParserImport = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(FindMeasure)
                            If MeasureParserImport.IsValidObject = True Then
                                GoTo EndOfDrop
                            End If
                        End If
                        If Not (FindMeasure Is Nothing) Then
                            If MessageBox.Show("Local Calculated  Measure:     " & MeasureGroupImport & vbCrLf & vbCrLf & _
                                               "Object from designer already exists on your computer." & vbCrLf & _
                                               "We recommend to use object from designer you are loading." & vbCrLf & _
                                               "If you select NO CubePlayer will use object from local computer." & vbCrLf & vbCrLf & _
                                               "Do you want to use it from designer you are loading?", "CubePlayer", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                FindMeasure = Nothing
                            Else
                                MeasureParserImport = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(FindMeasure)
                                If MeasureParserImport.IsValidObject = True Then
                                    GoTo EndOfDrop
                                End If
                            End If
                        End If
                    Else
                        FindMeasure = LevelImport.MeasureFromUniqueName(MeasureGroupImport)
                        If Not (FindMeasure Is Nothing) Then
                            MeasureParserImport = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(FindMeasure)
                            If MeasureParserImport.IsValidObject = True Then
                                GoTo EndOfDrop
                            End If
                        End If
                    End If

                    If FindMeasure Is Nothing Then
                        If MeasureIsInCubeImport = True Then
                            Try

                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    ' When no existing measure has been taken over, a new local measure is built
                    ' from the file in a temporary measure group.
                    If FindMeasure Is Nothing Then
                        If MeasureCstImport = True Then
                            Try
                                ' An empty display name leaves FindMeasure as Nothing and builds
                                ' no measure.
                                If MeasureImport = "" Then
                                    Exit Try
                                End If
                                Dim MdxCmd As String = ""
                                Dim FindMeasureGroup As Boolean = False
                                Dim MeasureGroupFound As CPMeasureGroup = Nothing
                                If measuresHUn.ToUpper = "[MEASURES]" Then
                                    Dim MeasuresHei As Heirarchy = Cube.GetHeirarchyFromString(measuresHUn)
                                    MeasureScopeImport = MeasuresHei.Levels(0).UniqueName & ".[X-CPTempMeasureGroup]"
                                Else
                                    MeasureScopeImport = "[Measures].[MeasuresLevel].[X-CPTempMeasureGroup]"
                                End If
                                ' The target group is found by a case-insensitive unique-name
                                ' match. When it is absent it is created on the measure level and
                                ' searched for again, so MeasureGroupFound is the instance held in
                                ' the collection. Errors here are reported through
                                ' ReconstructErrorMessage, but the import continues.
                                For Each MeaGr As CPMeasureGroup In LevelImport.UserMeasureGroups
                                    If MeaGr.UniqueName.ToUpper = MeasureScopeImport.ToUpper Then
                                        FindMeasureGroup = True
                                        MeasureGroupFound = MeaGr
                                        Exit For
                                    End If
                                Next
                                Dim MeasureDescription As String = ""
                                Try
                                    If FindMeasureGroup = False Then
                                        Dim UserMeasureGroupS As String = "X-CPTempMeasureGroup"
                                        ' The group name passed to CreateMeasureGroup comes from
                                        ' CaptionIzUNameGrupeMjera applied to the scope and the
                                        ' level name.
                                        UserMeasureGroupS = CaptionIzUNameGrupeMjera(MeasureScopeImport, LevelImport.Name)
                                        Cube.MeasureLevel.CreateMeasureGroup(UserMeasureGroupS)
                                        For Each MeaGr As CPMeasureGroup In LevelImport.UserMeasureGroups
                                            If MeaGr.UniqueName.ToUpper = MeasureScopeImport.ToUpper Then
                                                FindMeasureGroup = True
                                                MeasureGroupFound = MeaGr
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                    ReconstructErrorMessage("data area")
                                End Try
                                Try

                                Catch ex As Exception
                                    ReconstructErrorMessage("data area")
                                End Try
                                ' The nested tests guard, in this order, against a missing level,
                                ' a Nothing DefaultMeasureGroups collection and an empty one; in
                                ' any of these cases no measure is built and FindMeasure stays
                                ' Nothing.
                                If Not (LevelImport Is Nothing) Then
                                    If Not (LevelImport.DefaultMeasureGroups Is Nothing) Then
                                        ' A measure is built only when the level has at least one
                                        ' default measure group.
                                        If LevelImport.DefaultMeasureGroups.Count > 0 Then
                                            If FindMeasure Is Nothing Then
                                                Dim HUn As String = ""
                                            End If
                                            ' The measure is created with Local scope inside the
                                            ' group found or created above.
                                            FindMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(MeasureGroupFound, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.Local)
                                            Dim DisplayNameU As String = CaptionIzUNameMjere(MeasureGroupImport)
                                            MdxCmd = Doc.SelectSingleNode("/Measure/MdxCommand").InnerText
                                            ' PopuniMjeruUcitanimPodacima is given the new
                                            ' measure, the display name, the file's MDX and an
                                            ' empty description, and its return value replaces
                                            ' FindMeasure.
                                            FindMeasure = PopuniMjeruUcitanimPodacima(FindMeasure, MeasureImport, MdxCmd, MeasureDescription, 0, False, "", False, False)
                                            ' These properties are set after
                                            ' PopuniMjeruUcitanimPodacima, so the designer-local
                                            ' flag, unique name, empty format string and solve
                                            ' order 0 hold whatever that call assigned.
                                            FindMeasure.IsItDesignerLocalObject = True
                                            FindMeasure.UniqueName = measuresHUn & ".[" & MeasureImport & "]"
                                            FindMeasure.FormatString = ""
                                            FindMeasure.SolveOrder = 0
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' Any failure while building the measure is reported through
                                ' ReconstructErrorMessage and ends the drop, so a half-built
                                ' measure is not passed on.
                                ReconstructErrorMessage("data area")
                                GoTo EndOfDrop
                            End Try
                        End If
                    End If
                    ' Only a built or taken-over measure goes on; it then passes through the same
                    ' clone and dispatch steps as a measure dropped from the cube tree.
                    If FindMeasure Is Nothing Then
                        GoTo EndOfDrop
                    End If
                    MyDataObject = FindMeasure
                    MyDataType = FindMeasure.GetType
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If

        End If

        ' Dispatch below tests MyDataType, which was read before this call, and then casts the
        ' result to that type. The object returned here must therefore be of the same type. A
        ' rejected file still reaches this line with its path string, so it ends in Case Else.
        MyDataObject = CloneObject(MyDataObject)

        ' Select Case True runs the first Case whose test holds. "Is GetType(...)" compares exact
        ' runtime types, so an object whose type derives from one of these classes, but is not
        ' that class, matches no Case and falls to Case Else.
        Select Case True
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                ' Any exception in the hierarchy case lands in the empty Catch below, and the
                ' method still goes on to raise PropertyChanged and select an item.
                Try
                    Dim Hei As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = MyDataObject

                    Dim zBlokForge As Boolean = False

                    ' The prompt appears only for a mixed table that is either not a pivot or is
                    ' this column list, and only when IsPrepareParserObject is false. Answering No
                    ' sets zBlokForge, which expands the hierarchy into one item per level. Yes,
                    ' or no prompt at all, adds the hierarchy as a single item.
                    If (mvarQueryDesigner.IsPivotTable = False AndAlso mvarQueryDesigner.IsMixedTable = True) Or (mvarQueryDesigner.IsMixedTable = True AndAlso Me.DataType = DataTypeEnum.ColumnData) Then
                        If Not (IsPrepareParserObject) Then
                            If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0080_DROP_HIERARCHY & vbCrLf & My.Resources.CubePlayerLocalization.Z0080_DROP_HIERARCHY_1 & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                                zBlokForge = True
                            Else
                                zBlokForge = False
                            End If
                        End If

                    Else
                        zBlokForge = False
                    End If

                    If zBlokForge = True Then
                        ' Every level is added. Only the depth-1 level is checked and marked
                        ' IsIncluded; all others start unchecked. Depths 2 to 15 map to
                        ' DimDataLevel0 to DimDataLevel13 (depth minus 2, so depth 5 gives
                        ' DimDataLevel3), and deeper levels get User3.
                        For Each L As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In Hei.Levels
                            Dim ListItemtemp As New ListViewItem
                            ListItemtemp.Checked = False
                            ' IsIncluded is cleared on every level before the depth test, so after
                            ' the loop only the depth-1 level is included, even if other levels
                            ' were included before the drop.
                            L.IsIncluded = False
                            Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                            Select Case L.Depth
                                Case 0
                                    ImageIndexNow = OlapIcons16.DimIcon
                                Case 1
                                    ImageIndexNow = OlapIcons16.User1
                                    L.IsIncluded = True
                                    ListItemtemp.Checked = True
                                Case 2
                                    ImageIndexNow = OlapIcons16.DimDataLevel0
                                Case 3
                                    ImageIndexNow = OlapIcons16.DimDataLevel1
                                Case 4
                                    ImageIndexNow = OlapIcons16.DimDataLevel2
                                Case 5
                                    ImageIndexNow = OlapIcons16.DimDataLevel3
                                Case 6
                                    ImageIndexNow = OlapIcons16.DimDataLevel4
                                Case 7
                                    ImageIndexNow = OlapIcons16.DimDataLevel5
                                Case 8
                                    ImageIndexNow = OlapIcons16.DimDataLevel6
                                Case 9
                                    ImageIndexNow = OlapIcons16.DimDataLevel7
                                Case 10
                                    ImageIndexNow = OlapIcons16.DimDataLevel8
                                Case 11
                                    ImageIndexNow = OlapIcons16.DimDataLevel9
                                Case 12
                                    ImageIndexNow = OlapIcons16.DimDataLevel10
                                Case 13
                                    ImageIndexNow = OlapIcons16.DimDataLevel11
                                Case 14
                                    ImageIndexNow = OlapIcons16.DimDataLevel12
                                Case 15
                                    ImageIndexNow = OlapIcons16.DimDataLevel13
                                Case Else
                                    ImageIndexNow = OlapIcons16.User3
                            End Select
                            ' The full label is the skiniZagrade form of the hierarchy unique
                            ' name, then ".", then the caption, used unless short names are on.
                            ' The short-names flag comes from the parent form when there is one,
                            ' otherwise from the designer. With neither, the label is the caption
                            ' only.
                            Dim UniqueNameTempHeiItem As String = L.HierarchyUniqueName
                            If Me.CPParentForm Is Nothing Then
                                If Not (mvarQueryDesigner Is Nothing) Then
                                    If Not (mvarQueryDesigner.IsShortNames = True) Then
                                        UniqueNameTempHeiItem = skiniZagrade(L.HierarchyUniqueName)
                                        ListItemtemp = AddListItem(UniqueNameTempHeiItem & "." & L.Caption, L, ImageIndexNow)
                                    Else
                                        ListItemtemp = AddListItem(L.Caption, L, ImageIndexNow)
                                    End If
                                Else
                                    ListItemtemp = AddListItem(L.Caption, L, ImageIndexNow)
                                End If
                            Else
                                If Not (Me.CPParentForm.IsShortNames = True) Then
                                    UniqueNameTempHeiItem = skiniZagrade(L.HierarchyUniqueName)
                                    ListItemtemp = AddListItem(UniqueNameTempHeiItem & "." & L.Caption, L, ImageIndexNow)
                                Else
                                    ListItemtemp = AddListItem(L.Caption, L, ImageIndexNow)
                                End If
                            End If
                        Next
                        Dim MyCurrentForgeLevel As Int16 = 0
                        ' The hierarchy is recorded in CPHeirarchies only when Contains reports it
                        ' absent. This is the list the axis checks at the top of this method scan
                        ' for other lists.
                        If Not (Me.CPHeirarchies Is Nothing) Then
                            If Not (Me.CPHeirarchies.Contains(New CPHeirarchy(Hei))) Then
                                Me.CPHeirarchies.Add(New CPHeirarchy(Hei))
                            End If
                        End If
                        ' Once the levels and the CPHeirarchies entry are in place, a Hierarchize
                        ' function is requested through OnMenuExternal_CreateDimFunction, with the
                        ' hierarchy passed in two argument positions.
                        Me.OnMenuExternal_CreateDimFunction(Me, Nothing, "Hierarchize", Hei, Nothing, Nothing, "", Hei, Nothing, "")

                    Else
                        ' In the single-item case the hierarchy becomes one entry with the List
                        ' icon, checked according to its IsIncluded.
                        Dim MyItem As New ListViewItem
                        MyItem.ImageIndex = OlapIcons16.List
                        MyItem.Text = Hei.Caption
                        MyItem.Checked = Hei.IsIncluded
                        Try
                            ' Setting Tag sits in its own Try whose failure is ignored, so the
                            ' item is still handed to AddListItem.
                            MyItem.Tag = Hei
                        Catch ex As Exception

                        End Try
                        AddListItem(MyItem, Hei)
                    End If
                Catch ex As Exception

                End Try

            ' A dropped level uses the same depth-to-icon mapping as the expansion above, but it
            ' is not checked automatically at depth 1.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                Dim Lev As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                Select Case Lev.Depth
                    Case 0
                        ImageIndexNow = OlapIcons16.DimIcon
                    Case 1
                        ImageIndexNow = OlapIcons16.User1
                    Case 2
                        ImageIndexNow = OlapIcons16.DimDataLevel0
                    Case 3
                        ImageIndexNow = OlapIcons16.DimDataLevel1
                    Case 4
                        ImageIndexNow = OlapIcons16.DimDataLevel2
                    Case 5
                        ImageIndexNow = OlapIcons16.DimDataLevel3
                    Case 6
                        ImageIndexNow = OlapIcons16.DimDataLevel4
                    Case 7
                        ImageIndexNow = OlapIcons16.DimDataLevel5
                    Case 8
                        ImageIndexNow = OlapIcons16.DimDataLevel6
                    Case 9
                        ImageIndexNow = OlapIcons16.DimDataLevel7
                    Case 10
                        ImageIndexNow = OlapIcons16.DimDataLevel8
                    Case 11
                        ImageIndexNow = OlapIcons16.DimDataLevel9
                    Case 12
                        ImageIndexNow = OlapIcons16.DimDataLevel10
                    Case 13
                        ImageIndexNow = OlapIcons16.DimDataLevel11
                    Case 14
                        ImageIndexNow = OlapIcons16.DimDataLevel12
                    Case 15
                        ImageIndexNow = OlapIcons16.DimDataLevel13
                    Case Else
                        ImageIndexNow = OlapIcons16.User3
                End Select
                ' The label rules match those used when a hierarchy is expanded: the skiniZagrade
                ' prefix and the caption unless short names are on, the caption alone otherwise,
                ' with the parent form's flag taking precedence over the designer's.
                Dim UniqueNameTempHeiItem As String = Lev.HierarchyUniqueName
                Dim ListItemtemp As ListViewItem
                If Me.CPParentForm Is Nothing Then
                    If Not (mvarQueryDesigner Is Nothing) Then
                        If Not (mvarQueryDesigner.IsShortNames = True) Then
                            UniqueNameTempHeiItem = skiniZagrade(Lev.HierarchyUniqueName)
                            ListItemtemp = AddListItem(UniqueNameTempHeiItem & "." & Lev.Caption, Lev, ImageIndexNow)
                        Else
                            ListItemtemp = AddListItem(Lev.Caption, Lev, ImageIndexNow)
                        End If
                    Else
                        ListItemtemp = AddListItem(Lev.Caption, Lev, ImageIndexNow)
                    End If
                Else
                    If Not (Me.CPParentForm.IsShortNames = True) Then
                        UniqueNameTempHeiItem = skiniZagrade(Lev.HierarchyUniqueName)
                        ListItemtemp = AddListItem(UniqueNameTempHeiItem & "." & Lev.Caption, Lev, ImageIndexNow)
                    Else
                        ListItemtemp = AddListItem(Lev.Caption, Lev, ImageIndexNow)
                    End If
                End If
                ' Tag is set to the level on the item that AddListItem returns, whichever of the
                ' label paths produced it.
                ListItemtemp.Tag = Lev
            ' Plain members take their text from MemberCaption and their checked state from
            ' IsIncluded.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                Dim Mem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = MyDataObject
                Dim MyItem As New ListViewItem
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                If Mem.IsCalculatedMember Then
                    ImageIndexNow = OlapIcons16.MemCal
                Else
                    ImageIndexNow = OlapIcons16.Member
                End If
                ' A member of a time dimension always gets the TimeHours icon, even when it is
                ' calculated.
                If Mem.Dimension.IsTimeDimension = True Then ImageIndexNow = OlapIcons16.TimeHours
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = Mem.MemberCaption

                MyItem.Checked = Mem.IsIncluded
                AddListItem(MyItem, Mem)
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                Dim Mem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = MyDataObject
                Dim MyItem As ListViewItem
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                ' LastPeriods members always get TimeBarLast. Range members get TimeBar on a time
                ' hierarchy and MemCalXC otherwise. Other members get TimeHours or MemCal, and a
                ' member without a hierarchy gets MemCal.
                If Not (Mem.Heirarchy Is Nothing) Then
                    If Mem.Heirarchy.IsTimeHierarchy = True Then
                        If Mem.CPMemberOption = CPMember.CPOption.LastPeriods Then
                            ImageIndexNow = OlapIcons16.TimeBarLast
                        ElseIf Mem.CPMemberOption = CPMember.CPOption.Range Then
                            ImageIndexNow = OlapIcons16.TimeBar
                        Else
                            ImageIndexNow = OlapIcons16.TimeHours
                        End If
                    Else
                        If Mem.CPMemberOption = CPMember.CPOption.LastPeriods Then
                            ImageIndexNow = OlapIcons16.TimeBarLast
                        ElseIf Mem.CPMemberOption = CPMember.CPOption.Range Then
                            ImageIndexNow = OlapIcons16.MemCalXC
                        Else
                            ImageIndexNow = OlapIcons16.MemCal
                        End If
                    End If
                Else
                    ImageIndexNow = OlapIcons16.MemCal
                End If
                ' CPMember items use Caption for their text, while plain members use
                ' MemberCaption.
                MyItem = New ListViewItem
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = Mem.Caption
                MyItem.Checked = Mem.IsIncluded
                AddListItem(MyItem, Mem)
            ' CPLevel items use TimeBarLast whatever their hierarchy and are checked according to
            ' IsIncluded.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                Dim CPLev As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.TimeBarLast
                Dim MyItem As New ListViewItem
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = CPLev.Caption
                MyItem.Checked = CPLev.IsIncluded
                AddListItem(MyItem, CPLev)
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery)
                Dim CPLevInnerQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery = MyDataObject
                Dim MyInnerQuery As DesignerInnerQuery = Nothing

                ' The dropped CPInnerQuery is rebuilt as a DesignerInnerQuery from its group name,
                ' its own name and its MDX text. That new object, not the CPInnerQuery, becomes
                ' the data of the list item.
                MyInnerQuery = New DesignerInnerQuery(mvarQueryDesigner, CPLevInnerQuery.CPInnerQueryGroup.Name, CPLevInnerQuery.Name, CPLevInnerQuery.MdxCommand)

                ' An inner query is added only when it is valid. An invalid query adds no item,
                ' and the method still continues to the event step below.
                If Not (MyInnerQuery Is Nothing) AndAlso MyInnerQuery.IsValid Then

                    Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.Query_16
                    Dim MyItem As New ListViewItem
                    MyItem.ImageIndex = ImageIndexNow
                    ' Text comes from ItemName and the item is always checked, with the Query_16
                    ' icon.
                    MyItem.Text = MyInnerQuery.ItemName
                    MyItem.Checked = True
                    AddListItem(MyItem, MyInnerQuery)
                End If

            ' KPI members use the KPI icon and are always checked.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember)
                Dim KPIMem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.KPIIcon
                Dim MyItem As New ListViewItem
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = KPIMem.Caption
                MyItem.Checked = True
                AddListItem(MyItem, KPIMem)
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                Dim RangeMem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.MemCalXC
                Dim MyItem As New ListViewItem
                ' A range on a time dimension gets TimeBar, while other ranges keep MemCalXC.
                ' Example: a time range with two parallel periods, dropped on the row list, ends
                ' with TimeRangeLag.
                If RangeMem.Dimension.IsTimeDimension = True Then

                    ImageIndexNow = OlapIcons16.TimeBar
                End If
                ' The lag icon is used only off the filter list and only when parallel periods
                ' exist. It replaces the TimeBar icon chosen for time dimensions.
                If Not Me.DataType = DataTypeEnum.FilterData AndAlso RangeMem.CPParallelPeriods.Count > 0 Then ImageIndexNow = OlapIcons16.TimeRangeLag
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = RangeMem.Caption

                MyItem.Checked = RangeMem.IsIncluded
                AddListItem(MyItem, RangeMem)
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                ' Exceptions in either arm fall into the empty Catch below, and the drop still
                ' goes on to the event step.
                Try
                    Dim MyItem As ListViewItem
                    ' On the filter list a time member is shown by its member's caption with the
                    ' plain Member icon. On other lists the icon is TimeBarLagToDate when it has
                    ' both parallel periods and periods-to-date, TimeBarLag or TimeBarToDate when
                    ' it has only one of them, and TimeLag when it has neither.
                    If Me.DataType = DataTypeEnum.FilterData Then
                        Dim TimeMem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember = MyDataObject
                        Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.Member
                        MyItem = New ListViewItem
                        MyItem.ImageIndex = ImageIndexNow
                        ' The filter arm reads TimeMem.Member for its caption, so the time member
                        ' needs an attached member here.
                        MyItem.Text = TimeMem.Member.MemberCaption
                        MyItem.Checked = TimeMem.IsIncluded
                        AddListItem(MyItem, TimeMem)
                    Else
                        Dim TimeMem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember = MyDataObject
                        Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.TimeLag
                        MyItem = New ListViewItem
                        If TimeMem.CPParallelPeriods.Count > 0 AndAlso TimeMem.CPPeriodsToDates.Count > 0 Then
                            ImageIndexNow = OlapIcons16.TimeBarLagToDate
                        Else
                            ' When only one of the two lists is non-empty, these two separate
                            ' tests pick its icon. Example: one parallel period and no
                            ' periods-to-date gives TimeBarLag; zero of both keeps TimeLag.
                            If TimeMem.CPParallelPeriods.Count > 0 Then
                                ImageIndexNow = OlapIcons16.TimeBarLag
                            End If
                            If TimeMem.CPPeriodsToDates.Count > 0 Then
                                ImageIndexNow = OlapIcons16.TimeBarToDate
                            End If
                        End If
                        MyItem.ImageIndex = ImageIndexNow
                        MyItem.Text = TimeMem.Caption
                        MyItem.Checked = TimeMem.IsIncluded
                        AddListItem(MyItem, TimeMem)
                    End If
                Catch ex As Exception

                End Try
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                Dim Mea As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16

                ' Calculated measures get MeaCal and other measures get Measure.
                If Mea.IsCalculatedMember Then
                    ImageIndexNow = OlapIcons16.MeaCal
                Else
                    ImageIndexNow = OlapIcons16.Measure
                End If
                Dim MyMeasureGroups_ As New ListViewItem
                MyMeasureGroups_.ImageIndex = ImageIndexNow
                ' The text prefers MemberCaption, then Caption. When both are empty the item has
                ' no text.
                If Not (Mea.MemberCaption = "") Then
                    MyMeasureGroups_.Text = Mea.MemberCaption
                Else
                    If Not (Mea.Caption = "") Then
                        MyMeasureGroups_.Text = Mea.Caption
                    End If
                End If
                Try
                    If Mea.MDXwithALL = "" Then
                        Dim MyMember As String = ""
                        MyMember = Mea.ExtractRelatedWithExpression
                    End If
                Catch ex As Exception

                End Try
                ' Checked follows IsIncluded, and the item goes to the AddListItem overload that
                ' takes a prepared item and its object.
                MyMeasureGroups_.Checked = Mea.IsIncluded
                AddListItem(MyMeasureGroups_, Mea)
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
                Dim MyMeaGr As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = MyDataObject
                Dim ListItem As ListViewItem
                ' Measure groups use the raw image index 29 and the AddListItem overload that
                ' takes text, object and icon, and they show Name as their text.
                ListItem = AddListItem(MyMeaGr.Name, MyMeaGr, 29)
            ' LocalCalculatedMember is the type built from a .member-cfg file, so imported members
            ' end up in this case.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                Dim Mea As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                ' Local members on a time hierarchy get the Time icon, and all others get MemCal.
                If Mea.Heirarchy.IsTimeHierarchy = True Then
                    ImageIndexNow = OlapIcons16.Time
                Else
                    ImageIndexNow = OlapIcons16.MemCal
                End If
                Dim MyItem As New ListViewItem
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = Mea.Name
                MyItem.Checked = Mea.IsIncluded
                AddListItem(MyItem, Mea)
            ' Local sets, including those built from .localset-cfg files, show Name with the
            ' CalculatedSet icon.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                Dim LocSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.CalculatedSet
                Dim MyItem As New ListViewItem
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = LocSet.Name
                MyItem.Checked = LocSet.IsIncluded
                AddListItem(MyItem, LocSet)
            ' Named sets, including those built from .namedset-cfg files, use the same
            ' CalculatedSet icon as local sets, so the two look alike in the list.
            Case MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                Dim DroppedNamedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = MyDataObject
                Dim ImageIndexNow As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16 = OlapIcons16.CalculatedSet
                Dim MyItem As New ListViewItem
                MyItem.ImageIndex = ImageIndexNow
                MyItem.Text = DroppedNamedSet.Name
                MyItem.Checked = DroppedNamedSet.IsIncluded
                AddListItem(MyItem, DroppedNamedSet)
            ' Unmatched types, including the path string left by a failed or unrecognised file,
            ' add nothing and raise no event.
            Case Else
                GoTo EndOfDrop
        End Select
        ' The event carries the cloned object that was added to the list, not the object
        ' originally dropped.
        If MyFireEvent Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, MyDataObject)
            ' Selection runs after the event, so handlers of PropertyChanged see the list before
            ' ListViewSelectItem runs.
            ListViewSelectItem()


        End If
' This is the single exit point for both aborted and completed drops. It re-enables checked-change
' handling.
EndOfDrop:
        ' The flag is set to False rather than restored, so a drop made while it was already True
        ' leaves it False afterwards.
        Me.BlocCheckedChange = False
    End Sub

End Class
End Namespace
