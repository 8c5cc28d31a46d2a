' Round-trips objects through the program's Base64 and XML helpers and checks what comes back,
' including how bad or unexpected input is handled. Files go to temporary paths and are deleted in
' Finally blocks, so a failed assert leaves none behind. The document and recovery tests read the
' written file back, either with the same type or with a plain XmlDocument, to check what was
' stored.
Imports System.IO
Imports System.Xml
Imports Xunit

' How documents and recovery files keep objects as XML and Base64.
Public Class SerializationTests
    <Fact>
    Public Sub ExtendedConfigurationSurvivesBase64()
        Dim cfg As New GarroTix.Orion.Configuration.GenericConfiguration
        cfg.SetValue("width", 120)
        cfg.SetValue("color_schema", "Blue")
        ' The dictionary of colors checks that nested generic values survive, not only numbers and
        ' strings.
        cfg.SetValue("ColumnColors", New Dictionary(Of Integer, Drawing.Color) From {{1, Drawing.Color.Red}})
        Dim text As String = GarroTix.Orion.Poly.ObjectToBase64(cfg)
        Dim back = GarroTix.Orion.Poly.ObjectFromBase64(Of GarroTix.Orion.Configuration.GenericConfiguration)(text)
        Assert.Equal(120, back.GetValue(Of Integer)("width"))
        Assert.Equal("Blue", back.GetValue(Of String)("color_schema"))
        Assert.Equal(Drawing.Color.Red, back.GetValue(Of Dictionary(Of Integer, Drawing.Color))("ColumnColors")(1))
        ' A key that was never set reads back as the type's default, 0 for Integer.
        Assert.Equal(0, back.GetValue(Of Integer)("missing"))
        ' A stored Integer requested as String raises InvalidCastException instead of being
        ' converted.
        Assert.Throws(Of InvalidCastException)(Function() back.GetValue(Of String)("width"))
    End Sub

    <Fact>
    Public Sub SavedObjectOfAKindNoFileHoldsIsNotCreated()
        ' A sorted set whose comparer calls a delegate, as no document or setting of the program holds.
        Dim text As String = GarroTix.Orion.Poly.ObjectToBase64(New SortedSet(Of String)(Comparer(Of String).Create(AddressOf String.CompareOrdinal)) From {"b", "a"})
        ' Both Poly classes refuse to rebuild this object and raise SerializationException.
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() GarroTix.Orion.Poly.ObjectFromBase64(text))
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() GarroTix.Utility.Poly.ObjectFromBase64(text))
    End Sub

    <Fact>
    Public Sub BadBase64GivesNoConfiguration()
        ' Text that is not Base64 yields Nothing rather than an exception.
        Assert.Null(GarroTix.Orion.Poly.ObjectFromBase64(Of GarroTix.Orion.Configuration.GenericConfiguration)("not base64"))
    End Sub

    <Fact>
    Public Sub GridSettingsSurviveXmlAsBase64()
        Dim cpc As New GarroTix.Utility.Objects.CPC
        cpc.GridConfiguration = "<Grid Cols=""3"" />"
        Dim text As String = cpc.SaveToString()
        Dim back As New GarroTix.Utility.Objects.CPC
        ' The saved text is loaded into a fresh CPC, so only what SaveToString wrote can bring the
        ' grid XML back.
        back.Load(text)
        Assert.Equal(cpc.GridConfiguration, back.GridConfiguration)
    End Sub

    <Fact>
    Public Sub CubePlayerDocumentIsSavedAsUtf16AndReadBack()
        Dim file As String = Path.GetTempFileName()
        Try
            Dim doc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            doc.LoadXml("<Project name=""Sales""><Solutions /></Project>")
            doc.Save(file)
            Dim text As String = GarroTix.Orion.Core.EncodingUtility.ReadFile(file)
            ' The text is lower-cased before the check, so the encoding declaration passes however
            ' its case is written.
            Assert.Contains("encoding=""utf-16""", text.ToLowerInvariant())
            Dim back As New Garrotix.Orion.Core.CubePlayerXmlDocument
            back.Load(file)
            ' Reading the root attribute back shows that the UTF-16 file loads into a new
            ' document.
            Assert.Equal("Sales", back.DocumentElement.GetAttribute("name"))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub RecoveredDashboardIsAddedToTheWorkspaceProject()
        Dim file As String = Path.GetTempFileName()
        Try
            System.IO.File.WriteAllText(file, "<Project name=""WS"" location=""" & Path.GetTempPath() & """><Solutions /></Project>")
            Dim ws As New GarroTix.Utility.Recovery.RecoveryWorkspace(file)
            ' The workspace takes its name from the root element's name attribute.
            Assert.Equal("WS", ws.Name)
            ws.AddRecoveredDashboardNode("Sales", "Board1")
            ' Two dashboards under one solution name must share a single Solution node, with one
            ' QueryDashBoard entry each.
            ws.AddRecoveredDashboardNode("Sales", "Board2")
            ws.WriteProject()
            Dim doc As New XmlDocument
            doc.Load(file)
            Assert.Equal(1, doc.SelectNodes("//Solution[@name='Sales']").Count)
            Assert.Equal(2, doc.SelectNodes("//Solution[@name='Sales']/Dashboards/QueryDashBoard").Count)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ListFindsObjectsByAnEqualId()
        Dim list As New GarroTix.Orion.Objekti.Lista(Of GarroTix.Orion.Objekti.Element)
        Dim element As New GarroTix.Orion.Objekti.Element With {.Naziv = "A", .Oznaka = "A1"}
        list.Add(element)
        ' The new OID built from the same key is a different object, so GetByOID must match on an
        ' equal ID, not on the same reference.
        Dim sameId As New GarroTix.Orion.Core.OID(element.ID.Key)
        Assert.Same(element, list.GetByOID(sameId))
        ' The indexer finds the element by its Oznaka value.
        Assert.Same(element, list("A1"))
        ' An ID that was never added yields Nothing.
        Assert.Null(list.GetByOID(New GarroTix.Orion.Core.OID(Guid.NewGuid())))
    End Sub
End Class
