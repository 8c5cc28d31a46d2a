Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' ITableResult's copy of a result into a static report panel. A static result is read from
    ''' its own panel's document, so its header and data members are that document's axes: they
    ''' are copied into the target panel's axes, with the measure settings QueryTableResult hands
    ''' on the same way.
    ''' </summary>
    Partial Public Class QueryStaticResult

        Public Overridable Sub AddTableHeaderMembers(ByRef MyGridControl As C1FlexGrid, ByRef MyPanel As Solutions.QueryStaticReportPanel) Implements ITableResult.AddTableHeaderMembers
            If mvarQueryStaticReportPanel Is Nothing OrElse MyPanel Is Nothing Then Exit Sub
            CopyPanelAxis(mvarQueryStaticReportPanel.ItemColumnAxis, MyPanel.ItemColumnAxis)
            CopyPanelAxis(mvarQueryStaticReportPanel.ItemRowAxis, MyPanel.ItemRowAxis)
            CopyPanelAxis(mvarQueryStaticReportPanel.ItemFilterAxis, MyPanel.ItemFilterAxis)

            If Not String.IsNullOrEmpty(mvarLastMeasureName) Then MyPanel.LastMeasure = mvarLastMeasureName
            If mvarQueryMeasures Is Nothing Then Exit Sub
            If mvarIsKPIdefined Then MyPanel.AddKPIS(mvarQueryMeasures)
            If mvarQueryMeasures.IsMeasureStyleAvailable Then MyPanel.AddMeasureStyles(mvarQueryMeasures)
        End Sub

        Public Overridable Sub AddTableDataMembers(ByRef MyGridControl As C1FlexGrid, ByRef MyPanel As Solutions.QueryStaticReportPanel) Implements ITableResult.AddTableDataMembers
            If mvarQueryStaticReportPanel Is Nothing OrElse MyPanel Is Nothing Then Exit Sub
            CopyPanelAxis(mvarQueryStaticReportPanel.ItemDataAxis, MyPanel.ItemDataAxis)
        End Sub

        ''' <summary>
        ''' Replaces the target axis element's children with copies of the source axis element's
        ''' children, made in the target panel's document. Either axis missing leaves the target
        ''' as it is.
        ''' </summary>
        Private Sub CopyPanelAxis(ByVal MySourceAxis As System.Xml.XmlElement, ByVal MyTargetAxis As System.Xml.XmlElement)
            If MySourceAxis Is Nothing OrElse MyTargetAxis Is Nothing Then Exit Sub
            Dim MyDocument As System.Xml.XmlDocument = MyTargetAxis.OwnerDocument
            If MyDocument Is Nothing Then Exit Sub
            While MyTargetAxis.HasChildNodes
                MyTargetAxis.RemoveChild(MyTargetAxis.FirstChild)
            End While
            For Each MyNode As System.Xml.XmlNode In MySourceAxis.ChildNodes
                MyTargetAxis.AppendChild(MyDocument.ImportNode(MyNode, True))
            Next
        End Sub

    End Class
End Namespace
