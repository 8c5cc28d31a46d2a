' Keeps QueryDynamicDocument items for one Client and finds them by name regardless of case.
#Region "Imports"
#End Region
Public Class QueryDynamicDocuments
    Inherits CPBaseCollection(Of QueryDynamicDocument)


    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' Reports the runtime type name, so a subclass reports its own.
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns the first item whose ItemName equals Mykey ignoring case, so "sales" finds "SALES";
    ''' an empty or unmatched collection gives Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As QueryDynamicDocument
        Get
            With Me
                If .Count <= 0 Then Return Nothing

                For Each itm As QueryDynamicDocument In Me
                    If itm.ItemName.ToUpper.Equals(Mykey.ToUpper) Then Return itm
                Next
                Return Nothing
            End With
        End Get
    End Property

#Region "Property Client"
    Private mvarClient As Client
    Public ReadOnly Property Client() As Client
        Get
            Return mvarClient
        End Get
    End Property
#End Region


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.DynamicDocuments
        End Get
    End Property


    Public Sub New(ByRef MyClient As Client)
        ' Set only here; the Client property exposes it read-only.
        mvarClient = MyClient
    End Sub
End Class
