' Holds the members that locate one query table cell, each tagged with the table axis it sits on,
' and turns them into text for display and for MDX. Add appends a member unless one with the same
' UniqueName is already present, except when told not to check. Members are found again by index
' or by UniqueName. ShortTooltip groups their captions by row and column axis. The
' GetHeirarchyCommand overloads join their unique names into one list, and the second overload
' expands one chosen member into its descendants at a given level.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Class QueryTableCellMembers
    Inherits BaseCollectionObject
    ''' <summary>
    ''' Query result that owns this collection; it stays Nothing when the parameterless constructor
    ''' is used, and here only the QueryResult property reads it.
    ''' </summary>
    Private mvarQueryResult As QueryResult = Nothing

    Public Sub New()
    End Sub

    Public Sub New(ByRef MyQueryResult As QueryResult)
        mvarQueryResult = MyQueryResult
    End Sub

    Public Overrides ReadOnly Property ModuleName As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryTableCellMembers
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryTableCellMember
        Get
            Return DirectCast(List(MyIndex), QueryTableCellMember)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryTableCellMember
        Get
            For Each MyMember As QueryTableCellMember In List
                ' Linear search that returns the first member whose UniqueName matches under the
                ' VB = operator, or Nothing when none does; later members with the same UniqueName
                ' are never reached.
                If MyMember.UniqueName = MyItemName Then
                    Return MyMember
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property QueryResult As QueryResult
        Get
            Return mvarQueryResult
        End Get
    End Property

    Public Overrides ReadOnly Property ShortTooltip As String
        Get
            ' The text is built only while the cached value is empty, so once it has content later
            ' calls return it unchanged; with no row or column members it stays empty and is
            ' rebuilt on each call.
            If mvarShortTooltip = "" Then
                If Me.Count > 0 Then
                    Dim MyRowsToolTip As String = ""
                    Dim MyColsToolTip As String = ""
                    For MyIndex As Integer = 0 To Me.Count - 1
                        Dim MyMember As QueryTableCellMember = Me(MyIndex)
                        ' Captions collect into one "|"-joined string per axis; members on any
                        ' other axis are left out of the tooltip.
                        Select Case MyMember.TableAxisIndex
                            Case TableAxisIndexEnum.AxisIndexRow
                                MyRowsToolTip &= MyMember.Caption & "|"
                            Case TableAxisIndexEnum.AxisIndexColumn
                                MyColsToolTip &= MyMember.Caption & "|"
                        End Select
                    Next
                    If MyRowsToolTip <> "" Then
                        ' Drops the trailing "|", then turns each remaining "|" into a line break
                        ' plus twelve spaces so later captions line up under the first. Example:
                        ' rows A and B and column C give "Rows : A", "            B", "Cols : C"
                        ' on three lines. A "|" inside a caption is split the same way.
                        MyRowsToolTip = Left(MyRowsToolTip, MyRowsToolTip.Length - 1)
                        MyRowsToolTip = "Rows : " & MyRowsToolTip
                        MyRowsToolTip = Replace(MyRowsToolTip, "|", vbNewLine & "            ")
                        ' The row block ends with a line break so the column block starts on its
                        ' own line.
                        mvarShortTooltip &= MyRowsToolTip & vbNewLine
                    End If
                    If MyColsToolTip <> "" Then
                        MyColsToolTip = Left(MyColsToolTip, MyColsToolTip.Length - 1)
                        MyColsToolTip = "Cols : " & MyColsToolTip
                        MyColsToolTip = Replace(MyColsToolTip, "|", vbNewLine & "            ")
                        mvarShortTooltip &= MyColsToolTip
                    End If
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

#Region "Metodi Add, Insert, Remove"

    ' #############################################################################################
    ' #
    ' # Add
    ' #
    ' #############################################################################################
    ' # Registra a Category oggetto
    ' #############################################################################################
    Public Function Add(ByVal MyCategory As QueryTableCellMember) As Integer
        ' --- check esistenza elemento
        If Not Me.CheckingExistingItem(MyCategory.UniqueName) Then
            ' Appending at List.Count puts the member last, so its index is Count - 1; a member
            ' already present by UniqueName is not added again, and its current index is returned
            ' instead.
            Insert(List.Count, MyCategory)
            ' --- ritorno la nuova posizione
            Return List.Count - 1
        Else
            ' --- ritorno l'attuale posizione dell'elemento
            Return IndexOf(Me.Item(MyCategory.UniqueName))
        End If
    End Function

    Public Function Add(ByVal MyCategory As QueryTableCellMember, ByVal MyCheck As Boolean) As Integer
        ' --- check esistenza elemento
        If MyCheck Then
            Return Add(MyCategory)
        Else
            ' With MyCheck False the duplicate test is skipped, so two members with the same
            ' UniqueName can coexist.
            Insert(List.Count, MyCategory)
            ' --- ritorno la nuova posizione
            Return List.Count - 1
        End If
    End Function

    ' #############################################################################################
    ' #
    ' # Insert
    ' #
    ' #############################################################################################
    ' # Registra una Category oggetto
    ' #############################################################################################
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryTableCellMember)
        List.Insert(MyIndex, MyCategory)
    End Sub

    ' #############################################################################################
    ' #
    ' # Remove
    ' #
    ' #############################################################################################
    ' # Cancella una Category
    ' #############################################################################################
    Public Sub Remove(ByVal MyCategory As QueryTableCellMember)
        ' Remove and Contains work on the member object through the list, unlike Add, which
        ' matches on UniqueName.
        MyBase.List.Remove(MyCategory)
    End Sub

    ' #############################################################################################
    ' #
    ' # Contains 
    ' #
    ' #############################################################################################
    ' # controlla l'esistenza dell'oggetto 
    ' #############################################################################################
    Public Function Contains(ByVal MyCategory As QueryTableCellMember) As Boolean
        Return List.Contains(MyCategory)
    End Function

    ' #############################################################################################
    ' #
    ' # checks whether the provided key exist within the collection
    ' #
    ' #############################################################################################
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count > 0 Then
            For intCount As Integer = 0 To Count - 1
                Dim MyItems As QueryTableCellMember = Me.Item(intCount)
                ' String.Equals compares ordinally and is case-sensitive, so names differing only
                ' in case count as different; a member whose UniqueName is Nothing throws here.
                If MyItems.UniqueName.Equals(Key) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

#End Region

#Region "Comandi MDX di creazione Functions"

    ' ###################################################################################
    ' #
    ' # [GetHeirarchyCommand]
    ' #
    ' #   Crea il comando MDX con tutte le level di ogni TableCellMember della Collection
    ' #
    ' ###################################################################################
    Public Function GetHeirarchyCommand() As String
        Dim MyToken As String = String.Empty
        If Count <= 0 Then Return MyToken

        For Each MyTableCellMember As QueryTableCellMember In Me
            ' Each name after the first is preceded by ",|" and one "|" closes the list, so every
            ' name ends with "|". Example: [A].[x] and [B].[y] give "[A].[x],|[B].[y]|"; an empty
            ' collection gives "".
            If Not MyToken.Equals(String.Empty) Then MyToken &= ",|"
            MyToken &= MyTableCellMember.UniqueName
        Next
        If Not MyToken.Equals(String.Empty) Then MyToken &= "|"

        Return MyToken
    End Function

    ' ###################################################################################
    ' #
    ' # [GetHeirarchyCommand]
    ' #
    ' #   Crea il comando MDX con tutte le MyLevel di ogni TableCellMember della Collection
    ' #   tranne il Members passato che è sostituito dai suoi figli della MyLevel passata;
    ' #
    ' ###################################################################################
    Public Function GetHeirarchyCommand(ByRef MyCellMember As QueryTableCellMember _
                                      , ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) As String

        Dim MyToken As String = String.Empty
        If Count <= 0 Then Return MyToken

        For Each MyTableCellMember As QueryTableCellMember In Me
            If Not MyToken.Equals(String.Empty) Then MyToken &= ",|"
            ' Every member whose UniqueName equals the chosen one becomes an MDX Descendants call
            ' with the SELF flag, which yields that member's descendants on MyLevel only; other
            ' members pass through unchanged. Example: choosing [A].[x] with level [A].[L2] gives
            ' "Descendants ( [A].[x],[A].[L2],SELF ),|[B].[y]|".
            If MyTableCellMember.UniqueName.Equals(MyCellMember.UniqueName) Then
                MyToken &= "Descendants ( " & MyCellMember.UniqueName & "," & MyLevel.UniqueName & ",SELF )"
            Else
                MyToken &= MyTableCellMember.UniqueName
            End If
        Next
        If Not MyToken.Equals(String.Empty) Then MyToken &= "|"

        Return MyToken
    End Function

#End Region

End Class
