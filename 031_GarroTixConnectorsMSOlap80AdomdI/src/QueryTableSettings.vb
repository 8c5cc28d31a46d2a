' Keeps an ordered list of QueryTableSetting items that can be read by position or found by name,
' with names compared without regard to case. Add calls CheckingExistingItem before appending, so
' names stay unique only for items added through Add, while Insert places an item without that
' check.
Option Explicit On
Option Strict On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.OrionParser.Definitions.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.OrionParser.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.OlapWork.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.OrionParser.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.OrionParser
Public Class QueryTableSettings : Inherits BaseCollectionObject

    Public Function Add(ByVal MyCategory As QueryTableSetting) As Integer

        If Not CheckingExistingItem(MyCategory.ItemName) Then
            ' Appends at the end, so with three items the new one lands at index 3, which
            ' List.Count - 1 then returns.
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' IndexOf is given the passed object, not the stored item whose name matched.
            Return IndexOf(MyCategory)
        End If

    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryTableSetting)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryTableSetting)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryTableSetting) As Boolean
        Return List.Contains(MyCategory)
    End Function

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryTableSettings
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return MyBase.GetType.Name
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryTableSetting
        Get
            Return DirectCast(List(MyIndex), QueryTableSetting)
        End Get
    End Property


    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryTableSetting
        Get
            Dim MyItem As QueryTableSetting

            For Each MyItem In List
                ' Both names are upper-cased, so the first item whose name matches is returned, or
                ' Nothing if none does.
                If MyItem.ItemName.ToUpper.Equals(MyItemName.ToUpper) Then
                    Return MyItem
                End If
            Next

            Return Nothing

        End Get
    End Property

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean

        ' An empty list returns False without entering the loop.
        If Count <= 0 Then
            Return False
        End If
        Dim X As Integer

        For X = 0 To Count - 1
            If Item(X).ItemName.ToUpper.Equals(Key.ToUpper) Then
                Return True
            End If
        Next X

        Return False

    End Function
End Class
