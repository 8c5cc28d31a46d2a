' Holds dashboards owned either by a client alone or by a solution, depending on which constructor
' built it. The client is recorded in both cases, so Client is a plain field read. Name lookup
' works as in the panel collection.
Option Strict On
Option Explicit On

Imports GarroTixCommonDefinitions.clsConstants

Public Class QueryDashBoards
    Inherits CPBaseCollection(Of QueryDashBoard)

    Private mvarClient As Client
    Private mvarSolution As Solution


    Public Sub New(ByRef MyClient As Client)
        mvarClient = MyClient
        ' A Nothing solution marks a collection owned directly by a client.
        mvarSolution = Nothing
    End Sub

    Public Sub New(ByRef MySolution As Solution)
        ' The client is copied from the solution at construction, so MySolution must not be
        ' Nothing, and a later change to the solution's client is not seen here.
        mvarClient = MySolution.Client
        mvarSolution = MySolution
    End Sub

    Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryDashboards
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As QueryDashBoard
        Get
            With Me
                If .Count <= 0 Then
                    Return Nothing
                Else
                    For Each MyItem As QueryDashBoard In Me
                        ' This is a case-insensitive match where the first hit wins; if nothing
                        ' matches, the loop falls through to Nothing.
                        If MyItem.ItemName.ToUpper.Equals(Mykey.ToUpper) Then
                            Return DirectCast(MyItem, QueryDashBoard)
                        End If
                    Next
                    Return Nothing
                End If
            End With
        End Get
    End Property


    Public ReadOnly Property Client As Client
        Get
            Return mvarClient
        End Get
    End Property

End Class
