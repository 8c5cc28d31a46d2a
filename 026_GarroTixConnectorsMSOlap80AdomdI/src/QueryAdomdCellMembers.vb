' Holds ADOMD.NET Member objects for a query cell, optionally tied to a Cube, and builds text from
' them. Add keeps UniqueName unique by searching the list through CheckingExistingItem and the
' name indexer before appending, while Insert and the two-argument Add with MyCheck False skip
' that search. ShortTooltip builds and caches caption lines according to TableAxisIndex, and
' GetHeirarchyCommand joins the UniqueNames into one delimited string.
Option Explicit On
Option Strict On


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports Microsoft.AnalysisServices.AdomdClient

Public Class QueryAdomdCellMembers : Inherits BaseCollectionObject

    Private mvarCube As Cube = Nothing
    Private mvarTableAxisIndexEnum As TableAxisIndexEnum


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the cube for the Cube property; the parameterless constructor leaves it Nothing.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube)

        mvarCube = MyCube

    End Sub

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryTableCellMembers
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            Return CType(List.Item(MyIndex), Microsoft.AnalysisServices.AdomdClient.Member)
        End Get
    End Property

    ''' <summary>
    ''' A linear search that returns the first member with an equal UniqueName, or Nothing when none
    ''' matches, so callers must test the result.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            Dim mvarMember As Microsoft.AnalysisServices.AdomdClient.Member

            For Each mvarMember In List
                If mvarMember.UniqueName = MyItemName Then
                    Return mvarMember
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    Public ReadOnly Property TableAxisIndex() As TableAxisIndexEnum
        Get
            Return mvarTableAxisIndexEnum
        End Get
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Dim mvarI As Integer
            Dim mvarTempMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim mvarRows As String
            Dim mvarCols As String

            ' An empty cache triggers a rebuild, so the text is computed once and reused, and
            ' members added later do not change a tooltip already built. If nothing is collected,
            ' the build runs again on each read.
            If mvarShortTooltip = "" Then
                If Count > 0 Then
                    mvarRows = ""
                    mvarCols = ""

                    For mvarI = 0 To Count - 1
                        mvarTempMember = Item(mvarI)
                        ' Every member takes the same branch because TableAxisIndex is one value
                        ' for the whole collection; an axis other than Rows or Columns adds
                        ' nothing.
                        Select Case TableAxisIndex
                            Case TableAxisIndexEnum.Rows
                                mvarRows &= mvarTempMember.Caption & "|"

                            Case TableAxisIndexEnum.Columns
                                mvarCols &= mvarTempMember.Caption & "|"

                        End Select
                    Next mvarI

                    If mvarRows <> "" Then
                        ' Example: captions A and B give "A|B|", trimmed to "A|B", prefixed to
                        ' "Rows : A|B", then each bar becomes a line break plus indent so B starts
                        ' on its own indented line.
                        mvarRows = Microsoft.VisualBasic.Left(mvarRows, mvarRows.Length - 1)
                        mvarRows = "Rows : " & mvarRows
                        mvarRows = Replace(mvarRows, "|", vbCrLf & "            ")
                        mvarShortTooltip &= mvarRows & vbCrLf
                    End If

                    If mvarCols <> "" Then
                        mvarCols = Microsoft.VisualBasic.Left(mvarCols, mvarCols.Length - 1)
                        mvarCols = "Cols : " & mvarCols
                        mvarCols = Replace(mvarCols, "|", vbCrLf & "            ")
                        ' Unlike the rows block, no line break is appended, since this is the last
                        ' part of the text.
                        mvarShortTooltip &= mvarCols
                    End If
                End If
            End If

            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' A member whose UniqueName is already present is not added, and the index of the stored
    ''' member is returned instead. MyCategory must not be Nothing because its UniqueName is
    ''' read first.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Microsoft.AnalysisServices.AdomdClient.Member) As Integer

        'Check Existing Item
        If Not CheckingExistingItem(MyCategory.UniqueName) Then
            ' Appending at List.Count puts the member last, so its index is the new Count minus
            ' one.
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' The stored duplicate's index is returned, so callers get a valid position whether or
            ' not the member was added.
            Return IndexOf(Item(MyCategory.UniqueName))
        End If

    End Function

    Public Function Add(ByVal MyCategory As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyCheck As Boolean) As Integer

        If MyCheck Then
            Return Add(MyCategory)

        Else
            ' No duplicate check is made here: the same UniqueName can occur twice, and the name
            ' indexer then finds only the first.
            Insert(List.Count, MyCategory)
            Return List.Count - 1

        End If

    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Microsoft.AnalysisServices.AdomdClient.Member)

        List.Insert(MyIndex, MyCategory)

    End Sub

    Public Sub Remove(ByVal MyCategory As Microsoft.AnalysisServices.AdomdClient.Member)

        List.Remove(MyCategory)

    End Sub

    Public Function Contains(ByVal MyCategory As Microsoft.AnalysisServices.AdomdClient.Member) As Boolean

        Return List.Contains(MyCategory)

    End Function

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean

        Dim mvarI As Integer
        Dim mvarTempMember As Microsoft.AnalysisServices.AdomdClient.Member

        If Count <= 0 Then
            Return False
        End If

        For mvarI = 0 To Count - 1
            mvarTempMember = Item(mvarI)

            If mvarTempMember.UniqueName.Equals(Key) Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Function GetHeirarchyCommand() As String

        Dim mvarMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim mvarHerarchyCommand As String = String.Empty

        ' An empty collection returns String.Empty rather than a lone delimiter.
        If Count <= 0 Then Return mvarHerarchyCommand

        ' Example: UniqueNames X and Y give "X", then "X,|Y", and the closing bar makes "X,|Y|"; a
        ' single member X gives "X|".
        For Each mvarMember In Me
            If Not mvarHerarchyCommand.Equals(String.Empty) Then
                mvarHerarchyCommand &= ",|"
            End If

            mvarHerarchyCommand &= mvarMember.UniqueName
        Next

        If Not mvarHerarchyCommand.Equals(String.Empty) Then
            mvarHerarchyCommand &= "|"
        End If

        Return mvarHerarchyCommand

    End Function

End Class
