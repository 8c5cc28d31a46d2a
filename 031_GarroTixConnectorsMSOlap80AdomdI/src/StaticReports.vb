''' <summary>
''' Collection of StaticReport items built on CPBaseCollection, tied to the Client given at
''' construction, and identifying itself as ObjectTypeEnum.StaticReports with its runtime class name
''' as module name. The string indexer returns the first report whose ItemName matches the key
''' ignoring case through ToUpper, or Nothing when none matches. When items are present, a Nothing
''' key throws.
''' </summary>
Public Class StaticReports
    Inherits CPBaseCollection(Of StaticReport)

    Private mvarClient As Client

    Public Sub New(ByRef MyClient As Client)
        Me.mvarClient = MyClient
    End Sub

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.StaticReports
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As StaticReport
        Get
            If (Me.Count <= 0) Then Return Nothing
            For Each CurrentStaticReport As StaticReport In Me
                If (CurrentStaticReport.ItemName.ToUpper.Equals(Mykey.ToUpper) = True) Then
                    Return CurrentStaticReport
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return Me.mvarClient
        End Get
    End Property
End Class
