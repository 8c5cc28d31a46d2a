' Fills and extends the dialog's member grid, in which each row holds its index in column 0, a
' caption in column 1 and the resolved OLAP object in its UserData. PrepareGridMembers turns a
' list of strings into rows by trying a chain of cube lookups and parsers on each one, and the
' first that succeeds decides the row. The clipboard button instead copies objects straight from
' the clipboard list view. Before adding one, it asks CheckHierarchyInGrid whether that hierarchy
' is already present, and it rejects set-type clipboard entries. ObjectCaption supplies the
' caption for each copied object. Row 0 is never read as data: only rows from 1 upward are
' compared, so the grid counts as empty below two rows.
Imports System.Windows.Forms.ListView
Imports System.Math
Imports System.Collections.Specialized
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Common
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Server
Imports GarroTix.StrUtils
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext
Imports GarroTix.Common.XML
Imports GarroTix.Common.UnitLibrary
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
  Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "GRID"

  ''' <summary>
  ''' Appends one row per string that resolves and silently drops strings that match nothing. Column
  ''' 0 gets the new row's index. For example, when the grid holds one row, the first appended row
  ''' gets index 1.
  ''' </summary>
  Private Sub PrepareGridMembers(ByRef MyMembers As GarroTix.Strings.StringCollection)
    Dim i As Integer
    Dim CurrentMember As Member
    Dim LocalCalculatedMember As LocalCalculatedMember
    Dim itemname As String
    Dim CurrentLevel As Level
    Dim LocalCalculatedSet As LocalCalculatedSet


    Dim CurrentServerMember As Member
    Dim CurrentCalculatedMember As LocalCalculatedMember
    Dim CurrentCalculatedSet As LocalCalculatedSet


    ' With no cube nothing can be resolved, so the grid is left as is and CheckValues is not
    ' called.
    If Me.Cube Is Nothing Then Exit Sub
    With Me.GridMembers
      ' Redraw stays off while rows are appended in bulk. It is switched back on after the Try, so
      ' an exception part-way through still restores drawing, but it also stops the remaining
      ' strings from being processed.
      .Redraw = False
      Try
        For i = 0 To MyMembers.Count - 1
          ' Both sides are uppercased, so the suffix test ignores case. For example,
          ' "[Time].[Year].members" is treated as a level request.
          If MyMembers(i).ToString.ToUpper.EndsWith(".AllMembers".ToUpper) Or _
             MyMembers(i).ToString.ToUpper.EndsWith(".Members".ToUpper) Then
            CurrentLevel = Nothing
            itemname = ""
            ' Removing the suffix leaves a level unique name. For example,
            ' "[Time].[Year].AllMembers" becomes "[Time].[Year]", which is then looked up as a
            ' level.
            itemname = Replace(MyMembers(i), ".AllMembers", "", 1, -1, CompareMethod.Text)
            itemname = Replace(itemname, ".ALLMEMBERS", "")
            itemname = Replace(itemname, ".Members", "", 1, -1, CompareMethod.Text)
            itemname = Replace(itemname, ".MEMBERS", "")
            ' A level the cube lacks adds no row, and the items after it are still added.
            CurrentLevel = Me.Cube.LevelFromUniqueName(itemname)
            If CurrentLevel Is Nothing Then Continue For
            .Rows.Count += 1
            .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
            .Item(.Rows.Count - 1, 1) = CurrentLevel.Name
            CType(.Rows(.Rows.Count - 1), RowCol).UserData = CurrentLevel
          Else
            ' The newer helper-string formats are tried first, in a fixed order: calculated set,
            ' then server member, then calculated member. Each match ends with Continue For, so
            ' the older lookups below run only when all three return Nothing.
            If True Then ' NEW
              LocalCalculatedSet = ExtractDefinitionFromHelperString_Newversion_LCS(MyMembers(i), Me.Cube)
              If Not LocalCalculatedSet Is Nothing Then
                .Rows.Count += 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                .Item(.Rows.Count - 1, 1) = LocalCalculatedSet.Caption
                CType(.Rows(.Rows.Count - 1), RowCol).UserData = LocalCalculatedSet
                Continue For
              End If

              CurrentServerMember = ExtractDefinitionFromHelperString_Newversion_ServerMember(MyMembers(i), Me.Cube)
              If Not CurrentServerMember Is Nothing Then
                .Rows.Count += 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                .Item(.Rows.Count - 1, 1) = CurrentServerMember.Caption
                CType(.Rows(.Rows.Count - 1), RowCol).UserData = CurrentServerMember
                Continue For
              End If

              CurrentCalculatedMember = ExtractDefinitionFromHelperString_Newversion(MyMembers(i), Me.Cube)
              If Not CurrentCalculatedMember Is Nothing Then
                .Rows.Count += 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                ' A calculated member with an empty or missing caption is shown by its Name
                ' instead.
                If String.IsNullOrEmpty(CurrentCalculatedMember.Caption) Then
                  .Item(.Rows.Count - 1, 1) = CurrentCalculatedMember.Name
                Else
                  .Item(.Rows.Count - 1, 1) = CurrentCalculatedMember.Caption
                End If
                CType(.Rows(.Rows.Count - 1), RowCol).UserData = CurrentCalculatedMember
                Continue For
              End If
            End If
            ' Older chain, tried in order: server member by unique name, local calculated member
            ' by unique name, the older helper-string parser, and finally the _Create lookup.
            CurrentMember = Nothing
            CurrentMember = Me.Cube.MemberFromUniqueName(MyMembers(i))
            If Not CurrentMember Is Nothing Then
              .Rows.Count += 1
              .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
              .Item(.Rows.Count - 1, 1) = CurrentMember.MemberCaption
              CType(.Rows(.Rows.Count - 1), RowCol).UserData = CurrentMember
            Else
              LocalCalculatedMember = Nothing
              LocalCalculatedMember = Me.Cube.LocalCalculatedMemberFromUniqueName(MyMembers(i))
              If Not LocalCalculatedMember Is Nothing Then
                .Rows.Count += 1
                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                ' Rows from this branch and the next one show Name rather than Caption.
                .Item(.Rows.Count - 1, 1) = LocalCalculatedMember.Name
                CType(.Rows(.Rows.Count - 1), RowCol).UserData = LocalCalculatedMember
              Else
                LocalCalculatedMember = ExtractDefinitionFromHelperString(MyMembers(i), Me.Cube)
                If Not LocalCalculatedMember Is Nothing Then
                  .Rows.Count += 1
                  .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                  .Item(.Rows.Count - 1, 1) = LocalCalculatedMember.Name
                  CType(.Rows(.Rows.Count - 1), RowCol).UserData = LocalCalculatedMember
                Else
                  CurrentCalculatedSet = Nothing
                  ' This is the last resort; if it also returns Nothing, the string adds no row.
                  CurrentCalculatedSet = Me.Cube.LocalCalculatedMemberFromUniqueName_Create(MyMembers(i))
                  If Not CurrentCalculatedSet Is Nothing Then
                    .Rows.Count += 1
                    .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                    .Item(.Rows.Count - 1, 1) = CurrentCalculatedSet.Name
                    CType(.Rows(.Rows.Count - 1), RowCol).UserData = CurrentCalculatedSet
                  End If
                End If
              End If
            End If

          End If
        Next
      Catch ex As Exception

      End Try
      ' Selects the last row after filling, which is the most recently added one when any row was
      ' appended.
      .Row = .Rows.Count - 1
      .Redraw = True
    End With
    ' Runs once the rows are in place, outside the Redraw block.
    CheckValues()
  End Sub

#End Region

  ''' <summary>
  ''' Copies every acceptable clipboard item into the grid. Any exception is swallowed and ends the
  ''' copy loop early, so rows already appended remain.
  ''' </summary>
  Private Sub ButtonAddFromClipboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAddFromClipboard.Click
    Dim ClonedMember As ListViewItem
    Dim item As ListViewItem

    Try
      ' For DDLevel and ParallelPeriods, at least one data row must already exist beyond row 0.
      ' Otherwise a warning is shown and nothing is added.
      If mvarParserFunction.FunctionName = "DDLevel" Or _
         mvarParserFunction.FunctionName = "ParallelPeriods" Then
        If GridMembers.Rows.Count < 2 Then
          MessageBox.Show(My.Resources.CubePlayerLocalization.Z0027_YOU_HAVE_TO_SELECT_LEVEL, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          Exit Sub
        End If
      End If


      If DesignerClipbordListView.Items.Count > 0 Then
        For Each item In DesignerClipbordListView.Items
          ' The clone carries Tag, Text and Name, so CheckHierarchyInGrid receives a ListViewItem
          ' and reads its Tag as the hierarchy object.
          ClonedMember = New ListViewItem()
          ClonedMember.Tag = item.Tag
          ClonedMember.Text = item.Text
          ClonedMember.Name = item.Name
          ' Skips items whose hierarchy already has a row; the check shows its own message.
          If CheckHierarchyInGrid(ClonedMember) Then Continue For
          ' CPMember entries with these options stand for sets. Each one is reported and skipped
          ' while the loop continues with the next item. GetType Is matches the exact type only,
          ' so subclasses of CPMember pass through.
          If ClonedMember.Tag.GetType Is GetType(CPMember) AndAlso _
            ( _
            CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERParentUpMember_Object Or _
            CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERMemberCaption_Object Or _
            CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERMemberUniqueName_Object Or _
            CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERParentMember_Object Or _
            CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERParentUniqueName_Object Or _
            CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERNameLevel_Object Or _
       CType(ClonedMember.Tag, CPMember).CPMemberOption = CPMember.CPOption.CERNameMeasures_Object _
          ) Then
            MessageBox.Show( _
           "Clipboard element:" & vbCrLf & _
           vbCrLf & _
           "          " & CType(ClonedMember.Tag, CPMember).Caption & vbCrLf & _
           vbCrLf & _
           "is type of set and cannot be added to tuple members." & vbCrLf & _
           vbCrLf & _
           "Trasnform this element to type of member (using for example Item(0) function).", _
           "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Continue For
          End If

          ' Each accepted item is appended and selected on its own, so after the loop the last
          ' added row is selected. The caption comes from the original item's Tag, which is the
          ' same object stored in UserData.
          With Me.GridMembers
            .BeginUpdate()
            .Rows.Count += 1
            .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
            .Item(.Rows.Count - 1, 1) = ObjectCaption(item.Tag)
            CType(.Rows(.Rows.Count - 1), RowCol).UserData = item.Tag
            .Row = .Rows.Count - 1
            .EndUpdate()
          End With


        Next
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Maps an object to its caption by exact runtime type. Nothing, subclasses and any type not
  ''' listed give "".
  ''' </summary>
  Private Function ObjectCaption(ByVal oo As Object) As String
    Dim newValue As String
    Dim item As Object

    item = oo
    newValue = ""
    If item Is Nothing Then
      Return ""
    End If

    Select Case item.GetType
      Case GetType(Heirarchy)
        newValue = CType(item, Heirarchy).Caption
      Case GetType(Level)
        newValue = CType(item, Level).Caption
      Case GetType(Member)
        newValue = CType(item, Member).Caption
      Case GetType(CPMember)
        newValue = CType(item, CPMember).Caption
      Case GetType(RangeMember)
        newValue = CType(item, RangeMember).Caption
      Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        newValue = CType(item, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).Caption
      Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        newValue = CType(item, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Caption
      Case GetType(NamedSet)
        newValue = CType(item, NamedSet).Caption
      Case Else
        Return ""
    End Select
    Return newValue
  End Function

  ''' <summary>
  ''' Returns True when the object must not be added: it is Nothing, its type is unsupported, or its
  ''' hierarchy already appears in a data row (in which case a message is shown). Because the
  ''' empty-grid test comes before the type test, an unsupported type still returns False when the
  ''' grid has fewer than two rows.
  ''' </summary>
  Private Function CheckHierarchyInGrid(ByVal objectToCheck As Object) As Boolean
    If objectToCheck Is Nothing Then Return True
    Dim CurrMember As IHierarchy
    If Me.GridMembers.Rows.Count < 2 Then Return False
    If objectToCheck.GetType Is GetType(ListViewItem) Then
      Dim ListVi As ListViewItem = CType(objectToCheck, ListViewItem)
      CurrMember = CType(ListVi.Tag, IHierarchy)
    ElseIf objectToCheck.GetType Is GetType(Member) Then
      CurrMember = CType(objectToCheck, Member)
    ElseIf objectToCheck.GetType Is GetType(Level) Then
      CurrMember = CType(objectToCheck, Level)
    ElseIf objectToCheck.GetType Is GetType(LocalCalculatedMember) Then
      CurrMember = CType(objectToCheck, LocalCalculatedMember)
    ElseIf objectToCheck.GetType Is GetType(LocalCalculatedSet) Then
      CurrMember = CType(objectToCheck, LocalCalculatedSet)
    Else
      Return True
    End If
    Dim kk As Integer

    ' Starts at row 1, skipping row 0, and ignores rows without UserData. Hierarchies are matched
    ' by comparing their UniqueName strings.
    For kk = 1 To Me.GridMembers.Rows.Count - 1
      If Not CType(Me.GridMembers.Rows(kk), RowCol).UserData Is Nothing Then
        If CurrMember.Heirarchy.UniqueName = CType(CType(Me.GridMembers.Rows(kk), RowCol).UserData, IHierarchy).Heirarchy.UniqueName Then
          MessageBox.Show("Hierarchy:" & vbCrLf & _
            vbCrLf & _
            "          " & CurrMember.Heirarchy.UniqueName & _
            "          " & CurrMember.Heirarchy.Caption & vbCrLf & vbCrLf & _
            "already exists in list." & vbCrLf & _
            "You can add only one member from one hierarchy.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          Return True
        End If
      End If
    Next
    Return False
  End Function

  Private Sub ButtonAddMembers_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAddMembers.MouseHover
    Dim hintmessage As String

    hintmessage = ""
  End Sub

  ''' <summary>
  ''' Explicit values 0 to 22 fix each name to an integer, so code that stores or compares these as
  ''' integers keeps its meaning even if the entries are reordered.
  ''' </summary>
  Private Enum PredefinedMdxFunctions As Integer
    MDX_FUNCTION_TopCount = 0
    MDX_FUNCTION_TopPercent = 1
    MDX_FUNCTION_TopSum = 2
    MDX_FUNCTION_BottomCount = 3
    MDX_FUNCTION_BottomPercent = 4
    MDX_FUNCTION_BottomSum = 5
    MDX_FUNCTION_Head = 6
    MDX_FUNCTION_Tail = 7
    MDX_FUNCTION_Order = 8
    MDX_FUNCTION_Filter = 9
    MDX_FUNCTION_Hierarchize = 10
    MDX_FUNCTION_OrderByABC = 11
    MDX_FUNCTION_Remove = 12
    MDX_FUNCTION_Contribution = 13
    MDX_FUNCTION_SubTotals = 14
    MDX_FUNCTION_Generate = 15
    MDX_FUNCTION_NonEmpty = 16
    MDX_FUNCTION_Isolate = 17
    MDX_FUNCTION_DDLevel = 18
    MDX_FUNCTION_DDSet = 19
    MDX_FUNCTION_DDMember = 20
    MDX_FUNCTION_DUMember = 21
    MDX_FUNCTION_DUSet = 22
  End Enum
End Class
End Namespace
