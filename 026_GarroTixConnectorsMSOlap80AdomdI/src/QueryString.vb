''' <summary>
''' Holds a query text together with a key and an axis index. The key starts as the value of
''' GarroTix.Strings.GuidHelper.GetGUID(False, False), which is evaluated for each new instance,
''' unless the two-argument constructor or the Key setter replaces it. QueryStrings finds items by
''' this key, while the value starts as an empty string and the axis index starts as
''' AxisIndexUndefined.
''' </summary>
Public Class QueryString
    Private mvarValue As String = ""
    Private mvarKey As String = GarroTix.Strings.GuidHelper.GetGUID(False, False)
    Private mvarTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal MyValue As String)
        Me.New()
        mvarValue = MyValue
    End Sub

    Public Sub New(ByVal MyValue As String, ByVal MyKey As String)
        Me.New()
        mvarValue = MyValue
        mvarKey = MyKey
    End Sub

    Public Property TableAxisIndex() As TableAxisIndexEnum
        Get
            Return mvarTableAxisIndex
        End Get
        Set(ByVal value As TableAxisIndexEnum)
            mvarTableAxisIndex = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return mvarValue
        End Get
        Set(ByVal value As String)
            mvarValue = value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return mvarKey
        End Get
        Set(ByVal value As String)
            mvarKey = value
        End Set
    End Property

End Class
