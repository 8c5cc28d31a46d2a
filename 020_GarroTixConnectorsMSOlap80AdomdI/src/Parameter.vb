''' <summary>
''' Holds a named query parameter with its value, direction and nullability, either filled in by
''' hand or copied from an ADOMD.NET AdomdParameter, and Parameters keeps a list of them with one
''' entry per name. IsValid requires both a name and a value, and the default constructor leaves
''' both unset. Clone returns a separate Parameter that carries the same four settings.
''' </summary>
Public Class Parameter

#Region " Variable "
    Private mvarParameterName As String
    Private mvarValue As Object
    Private mvarDirection As System.Data.ParameterDirection
    Private mvarIsNullable As Boolean
#End Region

#Region " Constructors, Finalize "

    ''' <summary>
    ''' Create a new instance of the Parameter class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' These defaults leave IsValid False until both ParameterName and Value are assigned.
        mvarParameterName = ""
        mvarValue = Nothing
        mvarDirection = System.Data.ParameterDirection.Input
        mvarIsNullable = False
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the four settings, so later changes to the AdomdParameter are not seen
    ''' here.
    ''' </summary>
    Public Sub New(ByRef myAdomdParameter As Microsoft.AnalysisServices.AdomdClient.AdomdParameter)
        mvarParameterName = myAdomdParameter.ParameterName
        mvarValue = myAdomdParameter.Value
        mvarDirection = myAdomdParameter.Direction
        mvarIsNullable = myAdomdParameter.IsNullable
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Copies the fields one by one. Value is copied as a reference, so a mutable object held in it
    ''' is shared between the clone and the original.
    ''' </summary>
    Public Function Clone() As Parameter
        Dim MPAram As New Parameter

        MPAram.mvarParameterName = mvarParameterName
        MPAram.mvarValue = mvarValue
        MPAram.mvarDirection = mvarDirection
        MPAram.mvarIsNullable = mvarIsNullable

        Return MPAram
    End Function

#End Region

#Region " Properties "

    Public Property ParameterName() As String
        Get
            Return mvarParameterName
        End Get
        Set(ByVal value As String)
            mvarParameterName = value
        End Set
    End Property


    Public Property Value() As Object
        Get
            Return mvarValue
        End Get
        Set(ByVal value As Object)
            mvarValue = value
        End Set
    End Property

    Public Property Direction() As System.Data.ParameterDirection
        Get
            Return mvarDirection
        End Get
        Set(ByVal value As System.Data.ParameterDirection)
            mvarDirection = value
        End Set
    End Property

    Public Property IsNullable() As Boolean
        Get
            Return mvarIsNullable
        End Get
        Set(ByVal value As Boolean)
            mvarIsNullable = value
        End Set
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            ' In Visual Basic, Nothing compares equal to "" under =, so a name left as Nothing
            ' also makes the parameter invalid.
            If mvarParameterName = "" Then Return False
            ' Only Nothing is tested here, so a Value of DBNull.Value passes the check.
            If mvarValue Is Nothing Then Return False

            Return True
        End Get
    End Property
#End Region

End Class

Public Class Parameters
    Inherits CollectionBase

#Region " Methods "

    ''' <summary>
    ''' When a parameter with the same name is already held, nothing is added, and IndexOf looks for
    ''' this exact object. Parameter defines no equality of its own, so a second object with a name
    ''' already in use gets -1.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Parameter) As Integer
        If CheckingExistingItem(MyCategory.ParameterName) = False Then
            Insert(List.Count, MyCategory)
            Return CInt(List.Count - 1)
        Else
            Return CInt(IndexOf(MyCategory))
        End If

    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Parameter)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As Parameter
        Get
            Return CType(List(Index), Parameter)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first parameter whose name equals Mykey exactly, with case counting, or Nothing
    ''' when none matches or the list is empty.
    ''' </summary>
    Public ReadOnly Property Item(ByVal Mykey As String) As Parameter
        Get
            Dim i As Integer
            Dim tmpItem As Parameter

            If Count <= 0 Then Return Nothing
            For i = 0 To Count - 1
                tmpItem = Me.Item(i)
                If tmpItem.ParameterName.Equals(Mykey) Then
                    Return tmpItem
                End If
            Next
            Return Nothing
        End Get

    End Property

    Public Sub Remove(ByVal Category As Parameter)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As Parameter) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As Parameter) As Integer
        Return List.IndexOf(Category)
    End Function


    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        Dim tmpItem As Parameter

        If Count <= 0 Then Return False
        For i = 0 To Count - 1
            tmpItem = Me.Item(i)
            If tmpItem.ParameterName.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

End Class
