' Binds a chart to an XML element and makes sure that element holds a child named after
' CPGraph2DStyle, from which the chart's style object is built. The constructor stores the shared
' setting and the element, then InitialiseDocument finds or creates the style child and asks the
' setting to save. The style stays Nothing only when no style element exists and the element has
' no owner document to create one in.
Imports System.Xml

Public Class CPGraph2DChart
    Private mvarItemRoot As XmlElement
    Private mvarCPGraph2DSetting As CPGraph2DSetting
    Private mvarCPGraph2DStyle As CPGraph2DStyle
    Public Sub New(ByRef MyCPGraph2DSetting As CPGraph2DSetting, MyItemRoot As XmlElement)
        mvarItemRoot = MyItemRoot
        mvarCPGraph2DSetting = MyCPGraph2DSetting
        mvarCPGraph2DStyle = Nothing
        InitialiseDocument()
    End Sub
    Private Sub InitialiseDocument()
        Try
            Dim mvarItemElement As XmlElement
            Dim mvarItemElementName As String
            ' An empty element gets a fresh style child first, so the scan below finds it and
            ' builds the style from it.
            If mvarItemRoot.ChildNodes.Count <= 0 AndAlso
                mvarItemRoot.OwnerDocument IsNot Nothing Then
                mvarItemElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
                Call mvarItemRoot.AppendChild(mvarItemElement)
            End If
            If mvarItemRoot.ChildNodes.Count > 0 Then
                For Each mvarItemNode As XmlNode In mvarItemRoot.ChildNodes
                    mvarItemElement = TryCast(mvarItemNode, XmlElement)
                    If mvarItemElement Is Nothing Then Continue For
                    mvarItemElementName = mvarItemElement.Name
                    ' Each matching child replaces the previous style object, so with several
                    ' style children the last one wins.
                    If mvarItemElementName = GetType(CPGraph2DStyle).Name Then
                        mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, mvarItemElement, "")
                    End If
                Next
            End If
            ' Fallback for an element that had children but none named for the style type.
            If Me.mvarCPGraph2DStyle Is Nothing AndAlso
                mvarItemRoot.OwnerDocument IsNot Nothing Then
                mvarItemElement = mvarItemRoot.OwnerDocument.CreateElement(GetType(CPGraph2DStyle).Name)
                Call mvarItemRoot.AppendChild(mvarItemElement)
                mvarCPGraph2DStyle = New CPGraph2DStyle(Me.CPGraph2DSetting, mvarItemElement, "")
            End If
        Catch ex As Exception
        End Try
        ' Sits after the Try block, so the save is requested even when building the style threw
        ' and the exception was swallowed.
        Call CPGraph2DSetting.SaveDocument()
    End Sub
    Public ReadOnly Property CPGraph2DSetting As CPGraph2DSetting
        Get
            Return mvarCPGraph2DSetting
        End Get
    End Property
    Public ReadOnly Property CPGraph2DStyle As CPGraph2DStyle
        Get
            Return mvarCPGraph2DStyle
        End Get
    End Property
End Class
