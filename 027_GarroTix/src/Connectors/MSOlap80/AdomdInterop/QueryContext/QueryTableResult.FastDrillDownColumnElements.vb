' Reads the Member objects stored as user data in a grid's fixed header rows above one column and
' returns them as column-axis table members, each paired with its parent level from the selected
' cube.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MemberBrowsing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableResult
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.CP3.CalculatedMembers
Imports GarroTix.CP3.Expressions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
  Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult


#Region " GetFastDDColumnElements "
#Region " GetFastDDColumnElements "

    Public Function GetFastDDColumnElements(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer) As List(Of ITableMember)
      Dim MyList As New List(Of ITableMember)
      Try
        With MyGridControl
          If .Rows.Fixed > 0 Then
            For IRow As Integer = 0 To .Rows.Fixed - 1
              ' Only values whose type is exactly Member are used, so other values and subclasses
              ' are skipped.
              If Not .GetUserData(IRow, MyColumn) Is Nothing AndAlso _
                .GetUserData(IRow, MyColumn).GetType = GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(.GetUserData(IRow, MyColumn), Microsoft.AnalysisServices.AdomdClient.Member)

                ' Measure members are left out; the level name is compared without regard to case.
                If Not MyMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                  MyList.Add(New TableMember(MyMember, _
                                             mvarSelectedCube.GetParentLevel(MyMember), _
                                             TableAxisIndexEnum.Columns))

                End If
              End If
            Next IRow
          End If
        End With
      Catch ex As Exception
        'do nothing
      End Try

      ' Errors are swallowed, so the members gathered before a failure are still returned; a grid
      ' with no fixed rows yields an empty list.
      Return MyList
    End Function

#End Region
#End Region
  End Class
End Namespace
