' Serializes a local calculated member or a named set into a small XML file. The file records
' where the object lives, its MDX expression, a display name and free comments. Both
' ExportCPObject overloads follow the same order: build a CubePlayerXmlDocument in memory, place
' an XML declaration ahead of the root, append one CDATA-wrapped child per field in a fixed order,
' then write the whole document to the target path. Neither throws to its caller; success is
' reported only as True, and any exception becomes False.
Imports System.Xml
Imports GarroTix.Orion.Core
Imports GarroTix.Utility
Imports System.Xml.Serialization
Imports System.IO
Imports GarroTix.Orion.Common
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Common.Definitions

Partial Public Class Client

#Region "CubePlayerObjects-Export"

    ''' <summary>
    ''' Exports LocalCalculatedMember into XMl file
    ''' </summary>
    Public Function ExportCPObject(ByRef MyObject As LocalCalculatedMember, _
                                   ByVal MyItemName As String, _
                                   ByVal MyItemFile As String, _
                                   Optional ByVal MyComments As String = "" _
                                   ) As Boolean

        ' Any exception below is caught at the end and turns into a False result. That includes a
        ' NullReferenceException when Server, Database, Cube, Dimension, Heirarchy, ParentMember
        ' or its Level is Nothing, and an IO error while opening or writing the file. The document
        ' is built fully in memory first, so a failure while reading the object happens before the
        ' target file is opened.
        Try


            Dim CPXmlDoc As New CubePlayerXmlDocument
            Dim xmlDeclaration As XmlDeclaration
            ' The declaration is created unattached here and is only placed into the tree once the
            ' root exists.
            xmlDeclaration = CPXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

            'Create element 
            Dim elmRoot As XmlElement
            elmRoot = CPXmlDoc.CreateElement("Member")
            CPXmlDoc.AppendChild(elmRoot)
            ' InsertBefore moves the declaration in front of the root, so it becomes the first
            ' node even though the root was appended first.
            CPXmlDoc.InsertBefore(xmlDeclaration, elmRoot)

            Dim XmlElement As XmlElement
            ' Every value goes into a CDATA section rather than plain element text, so names and
            ' MDX holding characters such as < or & are stored without entity escaping.
            Dim XmlData As XmlCDataSection

            XmlElement = CPXmlDoc.CreateElement("DisplayName")
            XmlData = CPXmlDoc.CreateCDataSection(MyItemName)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Server")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Server.NetworkName)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("datasourceinfo")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Server.DataSourceInfo)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)


            XmlElement = CPXmlDoc.CreateElement("Database")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Database.Name)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Cube")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Cube.Name)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Dimension")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Dimension.Name)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Hierarchy")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Heirarchy.Name)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("LevelUniqueName")
            ' The level comes from the parent member, not from the calculated member, so the file
            ' records the unique name of the parent's level.
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.ParentMember.Level.UniqueName)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("ParentMember")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.ParentMember.UniqueName)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("MdxCommand")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Expression)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Comments")
            ' MyComments defaults to an empty string, which gives an empty CDATA section, so a
            ' Comments element is written on every successful export.
            XmlData = CPXmlDoc.CreateCDataSection(MyComments)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)


            ' Append is False, so an existing file at MyItemFile is overwritten. The bytes use the
            ' writer's encoding from EncodingUtility.GetDefaultCubePlayerEncoding.
            Dim s As New StreamWriter(MyItemFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                CPXmlDoc.Save(s)
            Finally
                If Not s Is Nothing Then
                    s.Close()
                End If
            End Try
            Return True

        Catch ex As Exception
        End Try
        ' Reached only after an exception was caught above.
        Return False

    End Function

    ''' <summary>
    ''' Exports NamedSet into XMl file
    ''' </summary>
    Public Function ExportCPObject(ByRef MyObject As NamedSet, _
                           ByVal MyItemName As String, _
                           ByVal MyItemFile As String, _
                           Optional ByVal MyComments As String = "" _
                           ) As Boolean

        ' As in the member export, a Nothing Server, Database or Cube, or any file error, ends in
        ' the Catch and a False result.
        Try


            Dim CPXmlDoc As New CubePlayerXmlDocument
            Dim xmlDeclaration As XmlDeclaration
            xmlDeclaration = CPXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

            'Create element 
            Dim elmRoot As XmlElement
            ' The root is NamedSet instead of Member, and the child layout differs from the member
            ' export.
            elmRoot = CPXmlDoc.CreateElement("NamedSet")
            CPXmlDoc.AppendChild(elmRoot)
            CPXmlDoc.InsertBefore(xmlDeclaration, elmRoot)


            Dim XmlElement As XmlElement
            Dim XmlData As XmlCDataSection

            XmlElement = CPXmlDoc.CreateElement("DisplayName")
            XmlData = CPXmlDoc.CreateCDataSection(MyItemName)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Server")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Server.NetworkName)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("datasourceinfo")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Server.DataSourceInfo)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Database")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Database.Name)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Cube")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.Cube.Name)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            ' SetDimensions is stored as one CDATA value under Dimensions. A named set gets no
            ' Hierarchy, LevelUniqueName or ParentMember elements.
            XmlElement = CPXmlDoc.CreateElement("Dimensions")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.SetDimensions)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("MdxCommand")
            XmlData = CPXmlDoc.CreateCDataSection(MyObject.SetExpression)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            XmlElement = CPXmlDoc.CreateElement("Comments")
            XmlData = CPXmlDoc.CreateCDataSection(MyComments)
            XmlElement.AppendChild(XmlData)
            elmRoot.AppendChild(XmlElement)

            ' The existing file is overwritten using the same encoding helper as the member
            ' export; Finally closes the writer whether or not Save succeeds.
            Dim s As New StreamWriter(MyItemFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                CPXmlDoc.Save(s)
            Finally
                If Not s Is Nothing Then
                    s.Close()
                End If
            End Try
            Return True

        Catch ex As Exception
        End Try
        Return False

    End Function

#End Region

End Class
