' Keeps a per-panel undo/redo history of cube queries and replays a chosen entry against the
' results shown in the active dashboard document. A CPInternalPanel owns a CPInternalQueries list,
' created on first use, plus a 1-based cursor. UpdateHistory and UpdateHistory1 drop any entries
' past the cursor, append a new CPInternalQuery and move the cursor to the end. The Move methods
' pick an entry, set the cursor to its Index, ask the active results source to re-execute that
' entry's MDX and measures, and then refresh the Edit menu items through UpdateHistoryMenus.
' CPInternalPanels and CPInternalQueries are typed lists with lookup by ID.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports C1.Win.C1Ribbon
Imports GarroTix.Strings

Namespace GarroTix.CubePlayer.Viewer

   ''' <summary>
   ''' Identified by the ID passed to its constructor, which CPInternalPanels uses as its lookup
   ''' key.
   ''' </summary>
   Public Class CPInternalPanel

      Private mvarID As String
      Private mvarCPInternalQueries As CPInternalQueries
      ''' <summary>
      ''' 1-based position of the current entry in CPInternalQueries, with 0 before any entry is
      ''' recorded. After an append it equals Count, so with 4 entries the newest is at 4, which is
      ''' item(3) in 0-based terms.
      ''' </summary>
      Private mvarCurrentHistoryIndex As Integer = 0

      Public Sub New(ByVal MyID As String)
         mvarID = MyID
      End Sub

      Public ReadOnly Property ID() As String
         Get
            ID = mvarID
         End Get
      End Property

      Public Property CurrentHistoryIndex() As Integer
         Get
            CurrentHistoryIndex = mvarCurrentHistoryIndex
         End Get
         Set(ByVal Value As Integer)
            mvarCurrentHistoryIndex = Value
         End Set
      End Property

      ''' <summary>
      ''' Walks the main form's active docked document again on each read and returns Nothing at the
      ''' first missing link: no active document, no Tag, a form that is not exactly
      ''' FormQueryDashboardSource, a Tag that is not exactly QueryDashBoard, or no current panel
      ''' source or dashboard panel. Type tests use GetType Is, so subclasses also give Nothing.
      ''' </summary>
      Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
         Get
            If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then
               Return Nothing
            Else
               If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                  Return Nothing
               Else

                  Dim Test As Boolean = True
                  ' Test is set to True just above, so this returns Nothing whenever the form's
                  ' type differs from FormQueryDashboardSource.
                  If Not Test = (FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)) Then
                     Return Nothing
                  Else
                     If Not FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(QueryDashBoard) Then
                        Return Nothing
                     Else
                        Dim ResultForm As FormQueryDashboardSource = FormMain.MainForm.DockingManager.ActiveDocument
                        Dim dash As QueryDashBoard = ResultForm.QueryDashBoard

                        If ResultForm.CurrentPanelSource Is Nothing Then
                           Return Nothing
                        Else
                           If ResultForm.CurrentPanelSource.QueryDashBoardPanel Is Nothing Then
                              Return Nothing
                           Else

                              ' The current panel source must be a
                              ' CubePlayerMultiResultsDataSource at this point; any other type
                              ' makes CType throw rather than return Nothing.
                              If CType(ResultForm.CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing Then
                                 Return Nothing
                              Else
                                 Return CType(ResultForm.CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource
                              End If
                           End If
                        End If
                     End If
                  End If
               End If
            End If
         End Get
      End Property

      ''' <summary>
      ''' Created on first read, so callers never get Nothing; every method in this class goes
      ''' through this property rather than the field.
      ''' </summary>
      Public ReadOnly Property CPInternalQueries() As CPInternalQueries
         Get
            If mvarCPInternalQueries Is Nothing Then
               mvarCPInternalQueries = New CPInternalQueries
            End If

            CPInternalQueries = mvarCPInternalQueries
         End Get
      End Property

      ''' <summary>
      ''' Enables First and Undo only when the cursor is past the first entry, and Last and Redo
      ''' only when it is before the last one. With 3 entries and the cursor at 1, First and Undo
      ''' turn off while Last and Redo stay on. With no entries the menu states are left unchanged.
      ''' </summary>
      Friend Sub UpdateHistoryMenus()

         If CPInternalQueries.Count > 0 Then
            FormMain.MainForm.MenuEditGotoFirst.Enabled = (mvarCurrentHistoryIndex > 1)
            FormMain.MainForm.MenuEditGotoLast.Enabled = (mvarCurrentHistoryIndex < CPInternalQueries.Count)

            FormMain.MainForm.MenuEditUndo.Enabled = (mvarCurrentHistoryIndex > 1)
            FormMain.MainForm.MenuEditRedo.Enabled = (mvarCurrentHistoryIndex < CPInternalQueries.Count)
         End If

      End Sub

      ''' <summary>
      ''' Records a new query after the current one and drops any entries that were ahead of the
      ''' cursor, as an undo stack does after a new action.
      ''' </summary>
      Friend Sub UpdateHistory(ByRef MyHistory As QueryHistory)

         Dim CPInternalQuery As New CPInternalQuery(MyHistory)

         If Not CPInternalQuery Is Nothing Then
            ' Truncation runs only when the cursor is before the end and there are at least two
            ' entries. Example: with 5 entries and the cursor at 3, 0-based items 3 and 4 (the 4th
            ' and 5th entries) are collected; after the append there are 4 entries and the cursor
            ' is 4.
            If mvarCurrentHistoryIndex < CPInternalQueries.Count AndAlso CPInternalQueries.Count > 1 Then
               ' Entries are gathered first and removed afterwards, because removing inside the
               ' index loop would shift the later items under it.
               Dim entriesToRemove As New ArrayList
               Dim ItemIndex As Integer

               For ItemIndex = mvarCurrentHistoryIndex To CPInternalQueries.Count - 1
                  entriesToRemove.Add(CPInternalQueries(ItemIndex))
               Next

               If entriesToRemove.Count > 0 Then
                  ' Removal is by instance, and any exception here is swallowed, so the append
                  ' below still happens.
                  Try
                     For ItemIndex = 0 To entriesToRemove.Count - 1
                        CPInternalQueries.Remove(CType(entriesToRemove(ItemIndex), CPInternalQuery))
                     Next
                  Catch ex As Exception
                  End Try
               End If
            End If

            ' The exception flag and measures come from the result currently shown, not from
            ' MyHistory, and the measures are stored as a Clone rather than as the live object.
            CPInternalQuery.IsExceptionDefined = CubePlayerResultsTableSource.QueryTableResult.IsExceptionDefined
            CPInternalQuery.QueryMeasures = CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Clone
            CPInternalQueries.Add(CPInternalQuery, True)
            ' Index is the entry's 1-based position, which the Move methods copy back into the
            ' cursor.
            CPInternalQuery.Index = CPInternalQueries.Count
            mvarCurrentHistoryIndex = CPInternalQueries.Count
         End If

         UpdateHistoryMenus()

      End Sub

      ''' <summary>
      ''' Only refreshes the menu states; MyHistory is not used.
      ''' </summary>
      Friend Sub UpdateHistory2(ByRef MyHistory As QueryHistory)
         UpdateHistoryMenus()
      End Sub


      ''' <summary>
      ''' Works like UpdateHistory but builds the entry field by field: the MDX comes from the
      ''' current result's SourceMdx (left empty when there is no result), Tag stays Nothing, and no
      ''' exception flag or measures are copied.
      ''' </summary>
      Friend Sub UpdateHistory1(ByRef MyHistory As QueryHistory)

         Dim CPInternalQuery As New CPInternalQuery
         CPInternalQuery.UniqueName = MyHistory.ItemUniqueName
         CPInternalQuery.ShortName = MyHistory.ShortName
         CPInternalQuery.FriendlyName = MyHistory.FriendlyName

         If Not CubePlayerResultsTableSource Is Nothing AndAlso Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
            CPInternalQuery.MdxCommand = CubePlayerResultsTableSource.QueryTableResult.SourceMdx
         End If

         If Not CPInternalQuery Is Nothing Then
            If mvarCurrentHistoryIndex < CPInternalQueries.Count AndAlso CPInternalQueries.Count > 1 Then

               Dim entriesToRemove As New ArrayList
               Dim ItemIndex As Integer

               For ItemIndex = mvarCurrentHistoryIndex To CPInternalQueries.Count - 1
                  entriesToRemove.Add(CPInternalQueries(ItemIndex))
               Next

               If entriesToRemove.Count > 0 Then
                  Try
                     For ItemIndex = 0 To entriesToRemove.Count - 1
                        CPInternalQueries.Remove(CType(entriesToRemove(ItemIndex), CPInternalQuery))
                     Next
                  Catch ex As Exception
                  End Try
               End If
            End If

            CPInternalQueries.Add(CPInternalQuery, True)
            CPInternalQuery.Index = CPInternalQueries.Count
            mvarCurrentHistoryIndex = CPInternalQueries.Count
         End If

         UpdateHistoryMenus()

      End Sub

      ''' <summary>
      ''' Jumps to the first entry and replays it with ReplaceResults. The cursor is updated before
      ''' the re-run, so it moves even when re-execution fails or is skipped because there is no
      ''' result source.
      ''' </summary>
      Friend Sub MoveFirst()
         If CPInternalQueries.Count <= 0 Then Return

         Dim LocalCPInternalQuery As CPInternalQuery = CPInternalQueries(0)
         If LocalCPInternalQuery Is Nothing Then
            Return
         End If

         mvarCurrentHistoryIndex = LocalCPInternalQuery.Index

         Try
            If Not CubePlayerResultsTableSource Is Nothing Then
               If Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                  Dim PreviousHistory As QueryHistory = Nothing

                  ' A Tag that is not a QueryHistory, such as the Nothing left by UpdateHistory1,
                  ' leaves PreviousHistory as Nothing.
                  If TypeOf LocalCPInternalQuery.Tag Is QueryHistory Then
                     PreviousHistory = CType(LocalCPInternalQuery.Tag, QueryHistory)
                  End If

                  ' For the first entry, the history passed on is the parent's first history,
                  ' reached through the second entry's Tag. With a single entry, or a Tag of
                  ' another type there, this throws, and the surrounding Try skips the re-run.
                  ' An empty Tag there keeps the first entry's own history.
                  If LocalCPInternalQuery.Index = 1 Then
                     Dim CurrentHistory As QueryHistory = CType(CPInternalQueries(1).Tag, QueryHistory)
                     If Not CurrentHistory Is Nothing Then PreviousHistory = CurrentHistory.Parent.QueryHistories(0)
                  End If

                  ' The entry's own stored MDX and measures are passed, so the replay shows that
                  ' entry's query rather than the one currently displayed.
                  CubePlayerResultsTableSource.OnReExecuteMeasures2(LocalCPInternalQuery.MdxCommand, True, LocalCPInternalQuery.QueryMeasures, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.ReplaceResults, PreviousHistory, Nothing, Nothing)
               End If
            End If

         Catch ex As Exception
         End Try

         UpdateHistoryMenus()

      End Sub

      ''' <summary>
      ''' Steps back one entry. With the cursor at 3 (1-based), item(1) in 0-based terms is the 2nd
      ''' entry, whose Index 2 becomes the cursor. That entry is replayed with DownLastHistory.
      ''' </summary>
      Friend Sub MovePrevious()
         If CPInternalQueries.Count <= 0 Then Return

         Dim LocalCPInternalQuery As CPInternalQuery = CPInternalQueries(mvarCurrentHistoryIndex - 2)
         If LocalCPInternalQuery Is Nothing Then
            Return
         End If

         mvarCurrentHistoryIndex = LocalCPInternalQuery.Index

         Try
            If Not CubePlayerResultsTableSource Is Nothing Then
               If Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                  Dim PreviousHistory As QueryHistory = Nothing

                  If TypeOf LocalCPInternalQuery.Tag Is QueryHistory Then
                     PreviousHistory = CType(LocalCPInternalQuery.Tag, QueryHistory)
                  End If

                  ' Same first-entry handling as in MoveFirst: an empty Tag on the second entry
                  ' keeps the first entry's own history.
                  If LocalCPInternalQuery.Index = 1 Then
                     Dim CurrentHistory As QueryHistory = CType(CPInternalQueries(1).Tag, QueryHistory)
                     If Not CurrentHistory Is Nothing Then PreviousHistory = CurrentHistory.Parent.QueryHistories(0)
                  End If

                  CubePlayerResultsTableSource.OnReExecuteMeasures2(LocalCPInternalQuery.MdxCommand, True, LocalCPInternalQuery.QueryMeasures, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DownLastHistory, PreviousHistory, Nothing, Nothing)
               End If
            End If

         Catch ex As Exception
         End Try

         UpdateHistoryMenus()

      End Sub

      ''' <summary>
      ''' Steps forward one entry: the 1-based cursor used as a 0-based position points at the next
      ''' entry. So cursor 2 reads item(2), the 3rd entry, and the cursor becomes 3. That entry is
      ''' replayed with DownLastHistory.
      ''' </summary>
      Friend Sub MoveNext()
         If CPInternalQueries.Count <= 0 Then Return

         Dim LocalCPInternalQuery As CPInternalQuery = CPInternalQueries(mvarCurrentHistoryIndex)
         If LocalCPInternalQuery Is Nothing Then
            Return
         End If

         mvarCurrentHistoryIndex = LocalCPInternalQuery.Index

         Try
            If Not CubePlayerResultsTableSource Is Nothing Then
               If Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                  Dim PreviousHistory As QueryHistory = Nothing

                  If TypeOf LocalCPInternalQuery.Tag Is QueryHistory Then
                     PreviousHistory = CType(LocalCPInternalQuery.Tag, QueryHistory)
                  End If

                  If LocalCPInternalQuery.Index = 1 Then
                     Dim CurrentHistory As QueryHistory = CType(CPInternalQueries(1).Tag, QueryHistory)

                     If Not CurrentHistory Is Nothing Then
                        PreviousHistory = CurrentHistory.Parent.QueryHistories(0)
                     End If
                  End If

                  CubePlayerResultsTableSource.OnReExecuteMeasures2(LocalCPInternalQuery.MdxCommand, True, LocalCPInternalQuery.QueryMeasures, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DownLastHistory, PreviousHistory, Nothing, Nothing)
               End If
            End If

         Catch ex As Exception
         End Try

         UpdateHistoryMenus()

      End Sub

      ''' <summary>
      ''' Jumps to the newest entry and replays it with RollupLastHistory. Here the Tag is cast
      ''' directly, so a Nothing Tag passes Nothing, and a Tag of another type throws, which the Try
      ''' absorbs.
      ''' </summary>
      Friend Sub MoveLast()
         If CPInternalQueries.Count <= 0 Then Return

         Dim LocalCPInternalQuery As CPInternalQuery = CPInternalQueries(CPInternalQueries.Count - 1)
         If LocalCPInternalQuery Is Nothing Then
            Return
         End If

         mvarCurrentHistoryIndex = LocalCPInternalQuery.Index

         Try
            If Not CubePlayerResultsTableSource Is Nothing Then
               If Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                  Dim PreviousHistory As QueryHistory = CType(LocalCPInternalQuery.Tag, QueryHistory)

                  CubePlayerResultsTableSource.OnReExecuteMeasures2(LocalCPInternalQuery.MdxCommand, True, LocalCPInternalQuery.QueryMeasures, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.RollupLastHistory, PreviousHistory, Nothing, Nothing)
               End If
            End If

         Catch ex As Exception
         End Try

         UpdateHistoryMenus()

      End Sub

      ''' <summary>
      ''' Returns the newest entry's MDX, or an empty string when there are fewer than two entries;
      ''' with a single entry the result is empty even though that entry holds MDX.
      ''' </summary>
      Friend Function GetLastHistoryMDX() As String
         GetLastHistoryMDX = ""
         If CPInternalQueries.Count <= 1 Then Return GetLastHistoryMDX

         Dim LocalCPInternalQuery As CPInternalQuery = CPInternalQueries(CPInternalQueries.Count - 1)
         If LocalCPInternalQuery Is Nothing Then
            Return GetLastHistoryMDX
         Else
            Return LocalCPInternalQuery.MdxCommand
         End If
      End Function

   End Class

   ''' <summary>
   ''' Typed list of CPInternalPanel keyed by ID; lookups by key are linear scans over the list.
   ''' </summary>
   Public Class CPInternalPanels
      Inherits System.Collections.CollectionBase

      Sub New()
         MyBase.New()

      End Sub

      ''' <summary>
      ''' With MyCheck, a panel whose ID already exists is not added, and the index of the existing
      ''' panel is returned. Otherwise the panel is appended and its 0-based index is returned, so a
      ''' second distinct panel gives 1.
      ''' </summary>
      Public Function Add(ByVal MyCategory As CPInternalPanel, Optional ByVal MyCheck As Boolean = True) As Integer
         If MyCheck Then
            If Not CheckingExistingItem(MyCategory.ID) Then
               Insert(List.Count, MyCategory)

               Return List.Count - 1
            Else
               Return IndexOf(Item(MyCategory.ID))
            End If
         Else
            Insert(List.Count, MyCategory)

            Return List.Count - 1
         End If
      End Function


      Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPInternalPanel)
         List.Insert(MyIndex, MyCategory)
      End Sub

      Default Overloads ReadOnly Property Item(ByVal Index As Integer) As CPInternalPanel
         Get
            Item = CType(List.Item(Index), CPInternalPanel)
         End Get
      End Property

      ''' <summary>
      ''' Returns the first panel whose ID matches exactly (case-sensitive String.Equals), or
      ''' Nothing when none matches or the list is empty.
      ''' </summary>
      Default Overloads ReadOnly Property Item(ByVal Mykey As String) As CPInternalPanel
         Get

            If Count <= 0 Then Return Nothing

            For ItemIndex As Integer = 0 To Count - 1
               Dim ItemReturned As CPInternalPanel = Item(ItemIndex)

               If ItemReturned.ID.Equals(Mykey) Then Return ItemReturned
            Next

            Return Nothing
         End Get
      End Property

      Public Sub Remove(ByVal Category As CPInternalPanel)
         List.Remove(Category)
      End Sub

      Public Function Contains(ByVal Category As CPInternalPanel) As Boolean
         Contains = List.Contains(Category)
      End Function

      Public Function IndexOf(ByVal Category As CPInternalPanel) As Integer
         IndexOf = List.IndexOf(Category)
      End Function

      ''' <summary>
      ''' Same exact-ID scan as Item(String), reduced to a yes or no answer.
      ''' </summary>
      Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
         If Count <= 0 Then Return False

         For ItemIndex As Integer = 0 To Count - 1
            Dim ItemReturned As CPInternalPanel = Item(ItemIndex)

            If ItemReturned.ID.Equals(Key) Then Return True
         Next

         Return False
      End Function

   End Class


   ''' <summary>
   ''' Ordered list of CPInternalQuery entries for one panel; entries appended by CPInternalPanel
   ''' carry an Index of their position plus one.
   ''' </summary>
   Public Class CPInternalQueries
      Inherits System.Collections.CollectionBase

      Sub New()
         MyBase.New()

      End Sub

      ''' <summary>
      ''' While the list holds exactly one entry, the duplicate check is skipped. When the check
      ''' runs and an entry with the same ID exists, nothing is added, and the position of the
      ''' passed instance is returned, which is -1 if that instance is not itself in the list.
      ''' </summary>
      Public Function Add(ByVal MyCategory As CPInternalQuery, Optional ByVal MyCheck As Boolean = True) As Integer
         If List.Count = 1 Then MyCheck = False
         If MyCheck Then
            If Not CheckingExistingItem(MyCategory.ID) Then
               Insert(List.Count, MyCategory)

               Return List.Count - 1
            Else
               Return IndexOf(MyCategory)
            End If
         Else
            Insert(List.Count, MyCategory)

            Return List.Count - 1
         End If
      End Function


      Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPInternalQuery)
         List.Insert(MyIndex, MyCategory)
      End Sub

      ''' <summary>
      ''' A position outside 0 to Count-1 throws ArgumentOutOfRangeException from the underlying
      ''' list, so the Move methods depend on the cursor staying within range.
      ''' </summary>
      Default Overloads ReadOnly Property Item(ByVal Index As Integer) As CPInternalQuery
         Get
            Item = CType(List.Item(Index), CPInternalQuery)
         End Get
      End Property

      Default Overloads ReadOnly Property Item(ByVal Mykey As String) As CPInternalQuery
         Get

            If Count <= 0 Then Return Nothing

            For ItemIndex As Integer = 0 To Count - 1
               Dim ItemReturned As CPInternalQuery = Item(ItemIndex)

               If ItemReturned.ID.Equals(Mykey) Then Return ItemReturned
            Next

            Return Nothing
         End Get
      End Property

      Public Sub Remove(ByVal Category As CPInternalQuery)
         List.Remove(Category)
      End Sub

      Public Function Contains(ByVal Category As CPInternalQuery) As Boolean
         Contains = List.Contains(Category)
      End Function

      Public Function IndexOf(ByVal Category As CPInternalQuery) As Integer
         IndexOf = List.IndexOf(Category)
      End Function

      Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
         If Count <= 0 Then Return False

         For ItemIndex As Integer = 0 To Count - 1
            Dim ItemReturned As CPInternalQuery = Item(ItemIndex)

            If ItemReturned.ID.Equals(Key) Then Return True
         Next

         Return False
      End Function


   End Class

   ''' <summary>
   ''' One history entry: the MDX to replay, display names, the measures and exception flag captured
   ''' from the result, its 1-based Index (-1 until added), and an optional Tag holding the source
   ''' QueryHistory.
   ''' </summary>
   Public Class CPInternalQuery

      ''' <summary>
      ''' Each instance gets a fresh GUID string as its ID, which CPInternalQueries uses for its
      ''' duplicate check and key lookup.
      ''' </summary>
      Private mvarID As String = GarroTix.Strings.GuidHelper.GetGUID(False, False)
      Private mvarUniqueName As String = ""
      Private mvarMdxCommand As String = ""
      Private mvarShortName As String = ""
      Private mvarFriendlyName As String = ""
      Private mvarIsExceptionDefined As Boolean = False
      Private mvarIndex As Integer = -1
      Private mvarQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures

      Private mvarTag As Object = Nothing

      Public Sub New()
      End Sub

      ''' <summary>
      ''' Copies the names and MDX from the history and keeps the history itself as Tag; the ByRef
      ''' parameter is never reassigned.
      ''' </summary>
      Public Sub New(ByRef MyQueryHistory As QueryHistory)
         Me.New()

         mvarUniqueName = MyQueryHistory.ItemUniqueName
         mvarMdxCommand = MyQueryHistory.MdxCommand
         mvarShortName = MyQueryHistory.ShortName
         mvarFriendlyName = MyQueryHistory.FriendlyName

         mvarTag = MyQueryHistory

      End Sub

      ''' <summary>
      ''' Makes a copy with a new ID, so a clone never matches the original in an ID check;
      ''' QueryMeasures and Tag are assigned as they are, not cloned.
      ''' </summary>
      Public Function Clone() As CPInternalQuery

         Clone = New CPInternalQuery

         Clone.mvarID = GarroTix.Strings.GuidHelper.GetGUID(False, False)
         Clone.mvarUniqueName = mvarUniqueName
         Clone.mvarMdxCommand = mvarMdxCommand
         Clone.mvarShortName = mvarShortName
         Clone.mvarFriendlyName = mvarFriendlyName
         Clone.mvarIsExceptionDefined = mvarIsExceptionDefined
         Clone.mvarIndex = mvarIndex
         Clone.mvarQueryMeasures = mvarQueryMeasures
         Clone.mvarTag = mvarTag
      End Function

      Public ReadOnly Property ID() As String
         Get
            ID = mvarID
         End Get
      End Property

      Public Property UniqueName() As String
         Get
            UniqueName = mvarUniqueName
         End Get
         Set(ByVal Value As String)
            mvarUniqueName = Value
         End Set
      End Property

      Public Property MdxCommand() As String
         Get
            MdxCommand = mvarMdxCommand
         End Get
         Set(ByVal Value As String)
            mvarMdxCommand = Value
         End Set
      End Property

      Public Property Index() As Integer
         Get
            Index = mvarIndex
         End Get
         Set(ByVal Value As Integer)
            mvarIndex = Value
         End Set
      End Property

      Public Property ShortName() As String
         Get
            ShortName = mvarShortName
         End Get
         Set(ByVal Value As String)
            mvarShortName = Value
         End Set
      End Property

      Public Property FriendlyName() As String
         Get
            FriendlyName = mvarFriendlyName
         End Get
         Set(ByVal Value As String)
            mvarFriendlyName = Value
         End Set
      End Property

      Public Property IsExceptionDefined() As Boolean
         Get
            IsExceptionDefined = mvarIsExceptionDefined
         End Get
         Set(ByVal Value As Boolean)
            mvarIsExceptionDefined = Value
         End Set
      End Property

      Public Property QueryMeasures() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
         Get
            QueryMeasures = mvarQueryMeasures
         End Get
         Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures)
            mvarQueryMeasures = Value
         End Set
      End Property

      Public Property Tag() As Object
         Get
            Tag = mvarTag
         End Get
         Set(ByVal Value As Object)
            mvarTag = Value
         End Set
      End Property

   End Class

End Namespace
