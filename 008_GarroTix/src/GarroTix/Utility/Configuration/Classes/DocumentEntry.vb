Namespace GarroTix.Utility.Configuration.Classes

''' <summary>
''' A changed configuration document and the file it is saved to once the import is done.
''' </summary>
Public Class DocumentEntry

    Private ReadOnly mvarDocument As System.Xml.XmlDocument
    Private ReadOnly mvarFileName As String

    Public Sub New(ByVal MyDocument As System.Xml.XmlDocument, ByVal MyFileName As String)
        mvarDocument = MyDocument
        mvarFileName = MyFileName
    End Sub

    Public Sub Save()
        mvarDocument.Save(mvarFileName)
    End Sub

End Class

End Namespace
