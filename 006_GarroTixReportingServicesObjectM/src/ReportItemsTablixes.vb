' Keeps the tablix regions of one report body in insertion order. Add stores an item only when
' CheckingExistingItem finds no item of the same name, and appends it through Insert; Insert
' itself checks nothing. Names are compared case-sensitively with String.Equals both in
' CheckingExistingItem and in the string indexer, so the two agree on what a duplicate is. Report
' and Server are read through the ReportBody given to the constructor each time they are asked
' for.
Option Explicit On
Option Strict On

''==============================================================================================================================
'' Class ReportItemsTablixes
''==============================================================================================================================
Public Class ReportItemsTablixes
    Inherits BaseCollectionObject
    ''' <summary>
    ''' Collection of the tablix regions of one report body. Add keeps the items unique by name.
    ''' </summary>
    Private mvarReportBody As ReportBody

    ''=====================================================================================================================================
    '' CONSTRUCTOR SECTION  START
    ''=====================================================================================================================================
    Public Sub New(ByVal MyReportBody As ReportBody)
        MyBase.New()
        ' Kept as given; Report and Server dereference it on every read, so a body of Nothing
        ' makes them throw.
        mvarReportBody = MyReportBody
    End Sub
    ''=====================================================================================================================================
    '' CONSTRUCTOR SECTION  END
    ''=====================================================================================================================================

    ''=====================================================================================================================================
    '' METHODS SECTION START
    ''=====================================================================================================================================
    Public Overloads Function Add(ByVal MyCategory As ReportItemsTablix) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            ' Appending at List.Count makes the new index the old count: with three items stored,
            ' the new one lands at 3 and 3 is returned.
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' For a duplicate, this returns the position of the stored item that has the same name.
            Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' Places the item at any position without a name check, so unlike Add it can hold two items
    ''' with one name; an index past Count throws.
    ''' </summary>
    Public Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportItemsTablix)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Overloads Sub Remove(ByVal MyCategory As ReportItemsTablix)
        ' CollectionBase's List.Remove throws ArgumentException when the item is not in the
        ' collection.
        List.Remove(MyCategory)
    End Sub

    Public Overloads Function Contains(ByVal MyCategory As ReportItemsTablix) As Boolean
        ' Matches by the item's Equals, not by name: another object carrying a stored name gives
        ' False here, while CheckingExistingItem gives True.
        Return List.Contains(MyCategory)
    End Function
    ''=====================================================================================================================================
    '' METHODS SECTION ENDS
    ''=====================================================================================================================================

    ''=====================================================================================================================================
    '' PROPERTIES SECTION START
    ''=====================================================================================================================================
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportItemsTablix
        Get
            Return CType(List(MyIndex), ReportItemsTablix)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Key As String) As ReportItemsTablix
        Get
            Dim myObject As ReportItemsTablix
            For Each myObject In List
                ' Returns the first item whose name matches case-sensitively, or Nothing when none
                ' does, so Add's duplicate branch always finds the item it looks up.
                If myObject.Name.Equals(Key) Then Return myObject
            Next
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return Report.Server
        End Get
    End Property

    Public ReadOnly Property Report() As Report
        Get
            Return ReportBody.Report
        End Get
    End Property

    Public ReadOnly Property ReportBody() As ReportBody
        Get
            Return mvarReportBody
        End Get
    End Property

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim myIndex As Integer, myCategory As ReportItemsTablix
        If Count <= 0 Then Return False
        For myIndex = 0 To Count - 1
            myCategory = Item(myIndex)
            ' Same ordinal comparison as the string indexer, so "Main" and "main" count as
            ' different names.
            If myCategory.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
    ''=====================================================================================================================================
    '' PROPERTIES SECTION ENDED
    ''=====================================================================================================================================

End Class
