' Holds the QueryProperty objects of one QueryBase, treated as unique by ItemName. Add skips names
' that are already present, and lookups by name scan the list in order with exact comparison.
' Client and Solution are reached through the parent query's Solution, so both need a parent whose
' Solution is set.
Option Explicit On
Option Strict Off

Imports System.Collections

Public Class QueryProperties
    Inherits BaseCollectionObject

    Private mvarParent As QueryBase

#Region " CONSTRUCTOR "
    Public Sub New(ByRef MyParent As QueryBase)
        mvarParent = MyParent
    End Sub
#End Region

#Region " METHODS "
    ''' <summary>
    ''' Returns the new index, or, for a duplicate name, the IndexOf result for the passed object,
    ''' not for the stored property that has that name.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryProperty) As Integer
        'Prevent duplicate entries
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' No duplicate check here; only Add prevents repeated names.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryProperty)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryProperty)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryProperty) As Boolean
        Return List.Contains(MyCategory)
    End Function
#End Region

#Region " PROPERTIES "

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryProperties
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal MyIndex As Integer) As QueryProperty
        Get
            Return CType(List.Item(MyIndex), QueryProperty)
        End Get
    End Property

    ''' <summary>
    ''' The first property whose name matches exactly is returned, and Nothing when none matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyItemName As String) As QueryProperty
        Get
            Dim MyEnumerator As System.Collections.IEnumerator
            Dim MyFound As Boolean
            Dim MyQueryProperty As QueryProperty

            Try
                MyEnumerator = List.GetEnumerator()
                While MyEnumerator.MoveNext()
                    MyQueryProperty = MyEnumerator.Current
                    MyFound = MyQueryProperty.ItemName = MyItemName

                    If MyFound = True Then
                        Return MyQueryProperty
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

    Public ReadOnly Property Parent() As QueryBase
        Get
            Return mvarParent
        End Get
    End Property

    ''' <summary>
    ''' Reads through two levels, parent then its Solution, so both must be non-Nothing.
    ''' </summary>
    Public ReadOnly Property Client() As Client
        Get
            Return mvarParent.Solution.Client
        End Get
    End Property

    Public ReadOnly Property Solution() As Solution
        Get
            Return mvarParent.Solution
        End Get
    End Property
#End Region

#Region " PRIVATE METHODS "
    ''' <summary>
    ''' Compares ordinally, so Timeout and timeout are different keys; an empty collection returns
    ''' False without looping.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyCounter As Integer
        Dim MyQueryProperty As QueryProperty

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
