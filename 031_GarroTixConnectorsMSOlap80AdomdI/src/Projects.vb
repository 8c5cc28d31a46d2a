' Holds the Project objects that belong to one Client, treated as unique by ItemName. Add calls
' CheckingExistingItem first, so a second project with the same name is not inserted. The string
' indexer and CheckingExistingItem both scan the list in order and compare names exactly, with
' case mattering.
Option Explicit On
Option Strict On

Imports System.Collections
Imports GarroTix.Common.Types

Public Class Projects
    Inherits BaseCollectionObject

    Private mvarClient As Client

#Region " CONSTRUCTOR "
    Public Sub New(ByRef MyClient As Client)
        mvarClient = MyClient
    End Sub
#End Region

#Region " METHODS "
    ''' <summary>
    ''' Returns the new index, or, for a duplicate name, the IndexOf result for the passed object
    ''' itself rather than for the stored project that has that name.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Project) As Integer
        'Prevent duplicate entries
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' Writes straight to the list with no duplicate check, so only Add guards against repeated
    ''' names.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Project)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As Project)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As Project) As Boolean
        Return List.Contains(MyCategory)
    End Function
#End Region

#Region " PROPERTIES "

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Projects
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal MyIndex As Integer) As Project
        Get
            Return CType(List.Item(MyIndex), Project)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first project whose ItemName equals the given name exactly, or Nothing when none
    ''' matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyItemName As String) As Project
        Get
            Dim MyEnumerator As System.Collections.IEnumerator
            Dim MyFound As Boolean
            Dim MyProject As Project

            Try
                MyEnumerator = List.GetEnumerator()
                While MyEnumerator.MoveNext()
                    MyProject = CType(MyEnumerator.Current, Project)
                    MyFound = MyProject.ItemName = MyItemName

                    If MyFound = True Then
                        Return MyProject
                    End If
                End While

            Finally
                If TypeOf MyEnumerator Is IDisposable Then
                    TryCast(MyEnumerator, IDisposable).Dispose()
                End If
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            If mvarClient Is Nothing = False Then
                Return mvarClient
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region

#Region " PRIVATE METHODS "
    ''' <summary>
    ''' An empty collection returns False at once. String.Equals is ordinal, so Sales and sales
    ''' count as different keys.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyCounter As Integer
        Dim MyQueryProperty As Project

        If Me.Count <= 0 Then
            Return False
        End If

        For MyCounter = 0 To Me.Count - 1
            MyQueryProperty = Me.Item(MyCounter)

            If MyQueryProperty.ItemName.Equals(Key) = True Then
                Return True
            End If
        Next

        Return False
    End Function
#End Region
End Class
