' Holds the panels of one dashboard group and keeps a reference to that group, so the collection
' reaches its dashboard and client by going up through the group. Lookup by name scans the panels
' in order and ignores case.
Option Strict On
Option Explicit On

Imports GarroTixCommonDefinitions.clsConstants

Public Class QueryDashBoardPanels
    Inherits CPBaseCollection(Of QueryDashBoardPanel)

    Private mvarQueryDashBoardGroup As QueryDashBoardGroup

    ''' <summary>
    ''' The group is stored as given, and QueryDashBoard and Client read through it on every call,
    ''' so both throw if it is Nothing.
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoardGroup As QueryDashBoardGroup)
        Me.mvarQueryDashBoardGroup = MyQueryDashBoardGroup
    End Sub

    Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryDashboardPanels
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As QueryDashBoardPanel
        Get
            With Me
                If .Count <= 0 Then
                    Return Nothing
                Else
                    For Each MyItem As QueryDashBoardPanel In Me
                        ' Both sides are uppercased, so "Sales" matches "SALES". With duplicate
                        ' names the first in enumeration order wins, and a Nothing key throws
                        ' here.
                        If MyItem.ItemName.ToUpper.Equals(Mykey.ToUpper) Then
                            Return DirectCast(MyItem, QueryDashBoardPanel)
                        End If
                    Next
                    Return Nothing
                End If
            End With
        End Get
    End Property

    Public ReadOnly Property QueryDashBoardGroup As QueryDashBoardGroup
        Get
            Return mvarQueryDashBoardGroup
        End Get
    End Property

    Public ReadOnly Property QueryDashBoard As QueryDashBoard
        Get
            Return Me.QueryDashBoardGroup.QueryDashBoard
        End Get
    End Property

    Public ReadOnly Property Client As Client
        Get
            Return Me.QueryDashBoardGroup.Client
        End Get
    End Property

End Class
