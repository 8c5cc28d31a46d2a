Imports GarroTix.Orion.Core
''' <summary>
''' ReportDataSetFields class
''' </summary>
''' <remarks></remarks>
Public Class ReportDataSetFields
    Inherits BaseCollectionObject

#Region "Members"
    ''' <summary>
    ''' Parent data set. Server and Report are read through it, so both throw if the collection
    ''' was built with Nothing.
    ''' </summary>
    Private mvarReportDataSet As ReportDataSet
#End Region

#Region "Constructor"
    ''' <summary>
    ''' ReportDataSetfields initialize routine
    ''' </summary>
    ''' <param name="MyReportDataSet"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MyReportDataSet As ReportDataSet)
        mvarReportDataSet = MyReportDataSet
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSetField</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ReportDataSetField) As Integer
        ' Names are compared with String.Equals, so the check is ordinal and case-sensitive:
        ' "Amount" and "amount" both get in. When the name is taken nothing is added, and the
        ' index returned is the position of the item that already holds the name.
        If Not CheckingExistingItem(MyCategory.Name) Then
            ' Inserting at List.Count appends; with 3 items the new one goes to index 3.
            Insert(List.Count, MyCategory)
            ' After the append Count is 4, so 4 - 1 = 3 is the new item's index.
            Return (List.Count - 1)
        Else : Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' insert report DataSetField inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ReportDataSetField</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportDataSetField)
        ' There is no name check here, so calling Insert directly can store two items with the
        ' same name; the by-name Item then finds only the first.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a report DataSetField
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSetField</param>
    Public Sub Remove(ByVal MyCategory As ReportDataSetField)
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if report DataSetField already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSetField</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As ReportDataSetField) As Boolean
        ' This compares the object itself, not its name, whatever the summary says; for a name
        ' test use CheckingExistingItem.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive ReportDataSetField by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>ReportDataSetField</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportDataSetField
        Get
            Return CType(List.Item(MyIndex), ReportDataSetField)
        End Get
    End Property

    ''' <summary>
    ''' receive ReportDataSetField by name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>ReportDataSetField</returns>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportDataSetField
        Get
            For Each oReportDataSetField As ReportDataSetField In List
                ' Returns the first match in list order. An item whose Name is Nothing throws
                ' here, and a Key of Nothing matches nothing.
                If oReportDataSetField.Name.Equals(Key) Then Return oReportDataSetField
            Next
            ' A missing name gives Nothing rather than an error, so callers must test the
            ' result.
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' GetType gives the runtime type, so a subclass reports its own full name; for
            ' this class it is "GarroTix.ReportingServices.ObjectModel.ReportDataSetFields".
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent ReportDataSet object
    ''' </summary>
    ''' <returns>ReportDataSet</returns>
    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            Return mvarReportDataSet
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Server object
    ''' </summary>
    ''' <returns>Server</returns>
    Public ReadOnly Property Server() As Server
        Get
            ' Read through the parent on each call, so it follows any later change to the data
            ' set's Server.
            Return mvarReportDataSet.Server
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Report object
    ''' </summary>
    ''' <returns>Report</returns>
    Public ReadOnly Property Report() As Report
        Get
            Return mvarReportDataSet.Report
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' check if report DataSetField already exists with that name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        ' The loop below would also run zero times for Count 0 (0 To -1); this line only
        ' returns early.
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            ' Calls the Integer overload of Item, not the name lookup.
            Dim oReportDataSetField As ReportDataSetField = Me.Item(i)
            ' This is the same ordinal, case-sensitive match as the by-name Item, so Add and
            ' lookup agree on what counts as the same name.
            If oReportDataSetField.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class

''' <summary>
''' ReportDataSetQueryParameters class
''' </summary>
''' <remarks></remarks>
Public Class ReportDataSetQueryParameters

#Region "Members"
    Inherits BaseCollectionObject
    ''' <summary>
    ''' Only the query is stored. ReportDataSet, Report and Server are each reached by walking
    ''' up from it (query, then data set, then report, then server), so a Nothing link anywhere
    ''' on that chain throws.
    ''' </summary>
    Private mvarReportDataSetQuery As ReportDataSetQuery
#End Region

#Region "Constructor"
    ''' <summary>
    ''' ReportDataSetQueryParameters initialize routine
    ''' </summary>
    ''' <param name="MyReportDataSetQuery">ReportDataSetQuery</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyReportDataSetQuery As ReportDataSetQuery)
        mvarReportDataSetQuery = MyReportDataSetQuery
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSetQueryParameter</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ReportDataSetQueryParameter) As Integer
        ' Same rule as the other collections: ordinal, case-sensitive name check; on a clash
        ' nothing is added and the position of the item holding the name is returned.
        If Not CheckingExistingItem(MyCategory.Name) Then
            ' Appends; the next line returns the new last index.
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else : Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' insert report DataSetField inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ReportDataSetQueryParameter</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportDataSetQueryParameter)
        ' No name check, so a direct Insert can create duplicate names.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a report DataSetField
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSetQueryParameter</param>
    Public Sub Remove(ByVal MyCategory As ReportDataSetQueryParameter)
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if report DataSetField already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSetQueryParameter</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As ReportDataSetQueryParameter) As Boolean
        ' Compares the object, not its name.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive ReportDataSetQueryParameter by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>ReportDataSetQueryParameter</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportDataSetQueryParameter
        Get
            Return CType(List.Item(MyIndex), ReportDataSetQueryParameter)
        End Get
    End Property

    ''' <summary>
    ''' receive ReportDataSetQueryParameter by name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>ReportDataSetQueryParameter</returns>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportDataSetQueryParameter
        Get
            Dim Enumerator As IEnumerator = Nothing
            Try
                Enumerator = Me.List.GetEnumerator
                While Enumerator.MoveNext
                    Dim oReportDataSetQueryParameter As ReportDataSetQueryParameter = CType(Enumerator.Current, ReportDataSetQueryParameter)
                    ' The first parameter in list order wins; a parameter with a Nothing Name
                    ' throws.
                    If oReportDataSetQueryParameter.Name.Equals(Key) Then Return oReportDataSetQueryParameter
                End While
            Finally
                ' Finally also runs on the early Return inside the loop. The enumerator is
                ' disposed only when it implements IDisposable.
                If Not Enumerator Is Nothing AndAlso TypeOf Enumerator Is IDisposable Then CType(Enumerator, IDisposable).Dispose()
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Report object
    ''' </summary>
    ''' <returns>Report</returns>
    Public ReadOnly Property Report() As Report
        Get
            Return Me.ReportDataSet.Report
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Server object
    ''' </summary>
    ''' <returns>Server</returns>
    Public ReadOnly Property Server() As Server
        Get
            ' Three hops up the chain on every call; each link must be set.
            Return Me.Report.Server
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent ReportDataSet object
    ''' </summary>
    ''' <returns>ReportDataSet</returns>
    Public ReadOnly Property ReportDataSet() As ReportDataSet
        Get
            Return Me.ReportDataSetQuery.ReportDataSet
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent ReportDataSetQuery object
    ''' </summary>
    ''' <returns>ReportDataSetQuery</returns>
    Public ReadOnly Property ReportDataSetQuery() As ReportDataSetQuery
        Get
            Return mvarReportDataSetQuery
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' check if report DataSetField already exists with that name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            ' Uses the Integer overload of Item.
            Dim oReportDataSetQueryParameter As ReportDataSetQueryParameter = Me.Item(i)
            If oReportDataSetQueryParameter.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class

''' <summary>
''' ReportDataSets class
''' </summary>
''' <remarks></remarks>
Public Class ReportDataSets
    Inherits BaseCollectionObject

#Region "Members"
    ''' <summary>
    ''' Parent report; Server is read through it, so a Nothing report makes Server throw.
    ''' </summary>
    Private mvarReport As Report
#End Region

#Region "Constructor"
    ''' <summary>
    ''' ReportDataSets initialize routine
    ''' </summary>
    ''' <param name="MyReport"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyReport As Report)
        mvarReport = MyReport
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSet</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ReportDataSet) As Integer
        ' A data set whose name is already present is not added; the comparison is ordinal and
        ' case-sensitive.
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else : Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' insert report DataSet inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ReportDataSet</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportDataSet)
        ' No name check, so a direct Insert can create duplicate data set names.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a report DataSet
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSet</param>
    Public Sub Remove(ByVal MyCategory As ReportDataSet)
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if report DataSet already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSet</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As ReportDataSet) As Boolean
        ' Compares the object, not its name.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive ReportDataSet by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>ReportDataSet</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportDataSet
        Get
            Return CType(List.Item(MyIndex), ReportDataSet)
        End Get
    End Property

    ''' <summary>
    ''' receive ReportDataSet by name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>ReportDataSet</returns>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportDataSet
        Get
            Dim Enumerator As IEnumerator = Nothing
            Try
                Enumerator = Me.List.GetEnumerator
                While Enumerator.MoveNext
                    Dim oReportDataSet As ReportDataSet = CType(Enumerator.Current, ReportDataSet)
                    ' The first data set in list order wins; Nothing is returned when none
                    ' matches.
                    If oReportDataSet.Name.Equals(Key) Then Return oReportDataSet
                End While
            Finally
                If Not Enumerator Is Nothing AndAlso TypeOf Enumerator Is IDisposable Then CType(Enumerator, IDisposable).Dispose()
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Report object
    ''' </summary>
    ''' <returns>Report</returns>
    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Server object
    ''' </summary>
    ''' <returns>Server</returns>
    Public ReadOnly Property Server() As Server
        Get
            ' Read through the report on each call.
            Return mvarReport.Server
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' check if report DataSet already exists with that name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim oReportDataSet As ReportDataSet = Me.Item(i)
            If oReportDataSet.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class

''' <summary>
''' ReportDataSources class
''' </summary>
''' <remarks></remarks>
Public Class ReportDataSources
    Inherits BaseCollectionObject

#Region "Members"
    ''' <summary>
    ''' Parent report; Server is read through it.
    ''' </summary>
    Private mvarReport As Report
#End Region

#Region "Constructor"
    ''' <summary>
    ''' ReportDataSources initialize routine
    ''' </summary>
    ''' <param name="MyReport"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyReport As Report)
        mvarReport = MyReport
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSource</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ReportDataSource) As Integer
        ' A data source whose name is already present is not added; the comparison is ordinal
        ' and case-sensitive.
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else : Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' insert report DataSource inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ReportDataSource</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportDataSource)
        ' No name check, so a direct Insert can create duplicate data source names.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a report DataSource
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSource</param>
    Public Sub Remove(ByVal MyCategory As ReportDataSource)
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if report DataSource already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">ReportDataSource</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As ReportDataSource) As Boolean
        ' Compares the object, not its name.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive ReportDataSource by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>ReportDataSource</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportDataSource
        Get
            Return CType(List.Item(MyIndex), ReportDataSource)
        End Get
    End Property

    ''' <summary>
    ''' receive ReportDataSource by name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>ReportDataSource</returns>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportDataSource
        Get
            Dim Enumerator As IEnumerator = Nothing
            Try
                Enumerator = Me.List.GetEnumerator
                While Enumerator.MoveNext
                    Dim oReportDataSource As ReportDataSource = CType(Enumerator.Current, ReportDataSource)
                    ' The first data source in list order wins; Nothing is returned when none
                    ' matches.
                    If oReportDataSource.Name.Equals(Key) Then Return oReportDataSource
                End While
            Finally
                If Not Enumerator Is Nothing AndAlso TypeOf Enumerator Is IDisposable Then CType(Enumerator, IDisposable).Dispose()
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Report object
    ''' </summary>
    ''' <returns>Report</returns>
    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Server object
    ''' </summary>
    ''' <returns>Server</returns>
    Public ReadOnly Property Server() As Server
        Get
            Return mvarReport.Server
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' check if report DataSource already exists with that name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim oReportDataSource As ReportDataSource = Me.Item(i)
            If oReportDataSource.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class

''' <summary>
''' ReportParameters class
''' </summary>
''' <remarks></remarks>
Public Class ReportParameters
    Inherits BaseCollectionObject

#Region "Members"
    ''' <summary>
    ''' Parent report; Server is read through it.
    ''' </summary>
    Private mvarReport As Report
#End Region

#Region "Constructor"
    ''' <summary>
    ''' ReportParameters initialize routine
    ''' </summary>
    ''' <param name="MyReport"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyReport As Report)
        mvarReport = MyReport
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">ReportParameter</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ReportParameter) As Integer
        ' A parameter whose name is already present is not added; the comparison is ordinal
        ' and case-sensitive.
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else : Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' insert report Parameter inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ReportParameter</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportParameter)
        ' No name check, so a direct Insert can create duplicate parameter names.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a report Parameter
    ''' </summary>
    ''' <param name="MyCategory">ReportParameter</param>
    Public Sub Remove(ByVal MyCategory As ReportParameter)
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if report Parameter already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">ReportParameter</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As ReportParameter) As Boolean
        ' Compares the object, not its name.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive ReportParameter by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>ReportParameter</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportParameter
        Get
            Return CType(List.Item(MyIndex), ReportParameter)
        End Get
    End Property

    ''' <summary>
    ''' receive ReportParameter by name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>ReportParameter</returns>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportParameter
        Get
            Dim Enumerator As IEnumerator = Nothing
            Try
                Enumerator = Me.List.GetEnumerator
                While Enumerator.MoveNext
                    Dim oReportParameter As ReportParameter = CType(Enumerator.Current, ReportParameter)
                    ' The first parameter in list order wins; Nothing is returned when none
                    ' matches.
                    If oReportParameter.Name.Equals(Key) Then Return oReportParameter
                End While
            Finally
                If Not Enumerator Is Nothing AndAlso TypeOf Enumerator Is IDisposable Then CType(Enumerator, IDisposable).Dispose()
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Report object
    ''' </summary>
    ''' <returns>Report</returns>
    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Server object
    ''' </summary>
    ''' <returns>Server</returns>
    Public ReadOnly Property Server() As Server
        Get
            Return mvarReport.Server
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' check if report Parameter already exists with that name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim oReportParameter As ReportParameter = Me.Item(i)
            If oReportParameter.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class

''' <summary>
''' ReportParameterValues class
''' </summary>
''' <remarks></remarks>
Public Class ReportParameterValues
    Inherits BaseCollectionObject

#Region "Members"
    ''' <summary>
    ''' Parent parameter. Report and Server are both read through it, so a Nothing parameter
    ''' makes them throw.
    ''' </summary>
    Private mvarReportParameter As ReportParameter
#End Region

#Region "Constructor"
    ''' <summary>
    ''' ReportParameterValues initialize routine
    ''' </summary>
    ''' <param name="MyReportParameter">ReportParameter</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef MyReportParameter As ReportParameter)
        mvarReportParameter = MyReportParameter
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">ReportParameterValue</param>
    ''' <param name="MyCheck"></param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As ReportParameterValue, Optional ByVal MyCheck As Boolean = False) As Integer
        ' The value check only runs when MyCheck is True. By default the same value can be
        ' added any number of times, and the by-value Item then returns the first one.
        If MyCheck Then
            ' Values are keyed by Value, not by Name as in the other collections.
            If Not CheckingExistingItem(MyCategory.Value) Then
                Insert(List.Count, MyCategory)
                Return (List.Count - 1)
            Else : Return List.IndexOf(Me(MyCategory.Value))
            End If
        Else
            ' Appended with no check at all, so duplicates of the same value are kept.
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        End If

    End Function

    ''' <summary>
    ''' insert report ParameterValue inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">ReportParameterValue</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ReportParameterValue)
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a report ParameterValue
    ''' </summary>
    ''' <param name="MyCategory">ReportParameterValue</param>
    Public Sub Remove(ByVal MyCategory As ReportParameterValue)
        ' Removes by object, so a value added twice needs two calls to clear.
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if report ParameterValue already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">ReportParameterValue</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As ReportParameterValue) As Boolean
        ' Compares the object, not its value.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive ReportParameterValue by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>ReportParameterValue</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As ReportParameterValue
        Get
            Return CType(List.Item(MyIndex), ReportParameterValue)
        End Get
    End Property

    ''' <summary>
    ''' receive ReportParameterValue by value
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>ReportParameterValue</returns>
    Default Public ReadOnly Property Item(ByVal Key As String) As ReportParameterValue
        Get
            Dim Enumerator As IEnumerator = Nothing
            Try
                Enumerator = Me.List.GetEnumerator
                While Enumerator.MoveNext
                    Dim oReportParameterValue As ReportParameterValue = CType(Enumerator.Current, ReportParameterValue)
                    ' Matches on Value; when duplicates were added without MyCheck, the first
                    ' occurrence wins.
                    If oReportParameterValue.Value.Equals(Key) Then Return oReportParameterValue
                End While
            Finally
                If Not Enumerator Is Nothing AndAlso TypeOf Enumerator Is IDisposable Then CType(Enumerator, IDisposable).Dispose()
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent ReportParameter object
    ''' </summary>
    ''' <returns>ReportParameter</returns>
    Public ReadOnly Property ReportParameter() As ReportParameter
        Get
            Return mvarReportParameter
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Report object
    ''' </summary>
    ''' <returns>Report</returns>
    Public ReadOnly Property Report() As Report
        Get
            Return Me.ReportParameter.Report
        End Get
    End Property

    ''' <summary>
    ''' retrieve parent Server object
    ''' </summary>
    ''' <returns>Server</returns>
    Public ReadOnly Property Server() As Server
        Get
            ' Taken from the parent parameter, not by walking through Report.
            Return Me.ReportParameter.Server
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' check if report ParameterValue already exists with that value
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim oReportParameterValue As ReportParameterValue = Me.Item(i)
            ' The same Value test as the by-value Item, so the MyCheck path in Add and the
            ' lookup agree.
            If oReportParameterValue.Value.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class

''' <summary>
''' Servers class
''' </summary>
''' <remarks></remarks>
Public Class Servers
    Inherits BaseCollectionObject

#Region "Constructor"
    ''' <summary>
    ''' servers initialize routine
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Add a param
    ''' </summary>
    ''' <param name="MyCategory">Server</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal MyCategory As Server) As Integer
        ' A server whose name is already present is not added; the comparison here is Equals,
        ' not the = used by the by-name Item.
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else : Return List.IndexOf(Me(MyCategory.Name))
        End If
    End Function

    ''' <summary>
    ''' insert report server inside collection
    ''' </summary>
    ''' <param name="MyIndex"></param>
    ''' <param name="MyCategory">Server</param>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Server)
        ' No name check, so a direct Insert can create duplicate server names.
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' remove a server
    ''' </summary>
    ''' <param name="MyCategory">Server</param>
    Public Sub Remove(ByVal MyCategory As Server)
        List.Remove(MyCategory)
    End Sub

    ''' <summary>
    ''' check if server already exists with that name
    ''' </summary>
    ''' <param name="MyCategory">Server</param>
    ''' <returns>boolean</returns>
    Public Function Contains(ByVal MyCategory As Server) As Boolean
        ' Compares the object, not its name.
        Return List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' receive server by index
    ''' </summary>
    ''' <param name="MyIndex">Integer</param>
    ''' <returns>server</returns>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As Server
        Get
            Return CType(List.Item(MyIndex), Server)
        End Get
    End Property

    ''' <summary>
    ''' receive server by name
    ''' </summary>
    ''' <param name="MyItemName">string</param>
    ''' <returns>server</returns>
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As Server
        Get
            Dim Enumerator As IEnumerator = Nothing
            Try
                Enumerator = Me.List.GetEnumerator
                While Enumerator.MoveNext
                    Dim oServer As Server = CType(Enumerator.Current, Server)
                    ' VB's = operator treats Nothing and "" as equal and follows Option
                    ' Compare, while CheckingExistingItem uses Equals, so the two can disagree
                    ' about the same server name.
                    If oServer.Name = MyItemName Then Return oServer
                End While
            Finally
                If Not Enumerator Is Nothing AndAlso TypeOf Enumerator Is IDisposable Then CType(Enumerator, IDisposable).Dispose()
            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' retrieve this object class name
    ''' </summary>
    ''' <returns>string</returns>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' check if server already exists with that name
    ''' </summary>
    ''' <param name="Key">string</param>
    ''' <returns>boolean</returns>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim oServer As Server = Me.Item(i)
            ' Name.Equals throws when a server's Name is Nothing, although the by-name Item
            ' copes with that case.
            If oServer.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function
#End Region

End Class
