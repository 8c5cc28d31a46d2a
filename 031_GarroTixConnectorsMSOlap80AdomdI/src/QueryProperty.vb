' Holds one name/value property of a query, read from a Property XML element. The element
' constructor runs InitialiseDocument, which sets IsValidDocument only when both a name and a
' value are present; the parent-only constructor leaves the value Nothing.
Option Explicit On
Option Strict Off

Public Class QueryProperty
    Inherits BaseObject

    Private mvarParent As QueryBase
    Private mvarPropertyElement As System.Xml.XmlElement
    Private mvarItemValue As Object

#Region " CONSTRUCTOR "
    Public Sub New(ByVal MyParent As QueryBase)
        mvarObjectType = ObjectTypeEnum.QueryProperty
        mvarItemValue = Nothing
        mvarParent = MyParent
    End Sub

    Public Sub New(ByVal MyParent As QueryBase, ByVal MyItemRoot As System.Xml.XmlElement)
        Me.New(MyParent)
        mvarPropertyElement = MyItemRoot
        InitialiseDocument()
    End Sub
#End Region

#Region " PROPERTIES "
    ''' <summary>
    ''' Setting the value changes only memory, not the XML element it was read from.
    ''' </summary>
    Public Overridable Property ItemValue() As Object
        Get
            Return mvarItemValue
        End Get
        Set(ByVal Value As Object)
            mvarItemValue = Value
        End Set
    End Property
#End Region

#Region " METHODS "

    ''' <summary>
    ''' The element must be named Property with name then value as its first two attributes. A blank
    ''' or whitespace name becomes an empty name, and a blank value becomes Nothing; either one
    ''' leaves the property invalid. For example, name Timeout with value " " gives ItemName Timeout
    ''' and ItemValue Nothing, so it is rejected.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            mvarIsValidDocument = False

            If mvarPropertyElement Is Nothing = True Then
                Exit Sub
            End If

            If mvarPropertyElement.Name <> "Property" Then
                Exit Sub
            End If

            If mvarPropertyElement.Attributes.Count < 2 Then
                Exit Sub
            End If

            If mvarPropertyElement.Attributes(0).Name <> "name" Then
                Exit Sub
            End If

            If mvarPropertyElement.Attributes(1).Name <> "value" Then
                Exit Sub
            End If

            If mvarPropertyElement.Attributes(0).Value Is Nothing Then
                mvarItemName = ""

            ElseIf mvarPropertyElement.Attributes(0).Value.Trim() = "" Then
                mvarItemName = ""

            Else
                mvarItemName = mvarPropertyElement.Attributes(0).Value

            End If

            If mvarPropertyElement.Attributes(1).Value Is Nothing Then
                mvarItemValue = Nothing

            ElseIf mvarPropertyElement.Attributes(1).Value.Trim() = "" Then
                mvarItemValue = Nothing

            Else
                ' The value is stored as the raw attribute string, untrimmed, so ItemValue read
                ' from XML is always a String even though it is typed Object.
                mvarItemValue = mvarPropertyElement.Attributes(1).Value

            End If

            If mvarItemName = "" Then
                Exit Sub
            End If

            If mvarItemValue Is Nothing Then
                Exit Sub
            End If

            ' Reached only when both checks above pass; every earlier exit leaves IsValidDocument
            ' false from the reset at the start.
            mvarIsValidDocument = True

        Catch ex As Exception
        End Try
    End Sub

#End Region
End Class
