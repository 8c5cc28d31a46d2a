' Builds a read-only view of one report parameter from an XML element. The constructor stores the
' owning Report and the node, then InitaliseDocument reads the Name attribute and walks the child
' elements. It hands DefaultValue and ValidValues elements to ExtractDefaultValues and
' ExtractValidValues, which fill the two ReportParameterValues collections and any data set
' reference. Outer element names are matched case-insensitively with any namespace prefix
' stripped. Parse errors are swallowed, so callers check IsValid, which becomes True only when the
' walk over the children finishes.
Imports System.Xml
''' -----------------------------------------------------------------------------
''' <summary>
''' A Class to represent a Report Parameter.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ReportParameter

#Region " Member variables "
    ''' <summary>
    ''' Kept so that GetOuterXML and GetInnerXML can return the parameter's markup.
    ''' </summary>
    Private mvarRootNode As XmlNode
    Private mvarReport As Report
    Private mvarName As String
    Private mvarDataType As String
    Private mvarPromt As String
    Private mvarHidden As Boolean
    Private mvarAllowNull As Boolean
    Private mvarInternal As Boolean
    Private mvarMultiValue As Boolean
    Private mvarAllowBlank As Boolean
    Private mvarDefaultValues As ReportParameterValues
    Private mvarValidValues As ReportParameterValues
    ''' <summary>
    ''' Set True only at the end of a complete parse in InitaliseDocument.
    ''' </summary>
    Private mvarIsValid As Boolean
    ''' <summary>
    ''' Stays Nothing unless a DataSetReference element appears under DefaultValue.
    ''' </summary>
    Private mvarDefaultReportDataSetReference As ReportDataSetReference
    ''' <summary>
    ''' Stays Nothing unless a DataSetReference element appears under ValidValues.
    ''' </summary>
    Private mvarValidReportDataSetReference As ReportDataSetReference
#End Region

#Region " Member declarations "
    Public Sub New(ByVal MyReport As Report, ByVal MyNode As XmlNode)
        mvarReport = MyReport
        mvarRootNode = MyNode
        mvarName = ""
        mvarDataType = ""
        mvarPromt = ""
        ' Both collections must exist before parsing, because the Extract methods add to them;
        ' they are therefore never Nothing, even when no values are found.
        mvarDefaultValues = New ReportParameterValues(Me)
        mvarValidValues = New ReportParameterValues(Me)
        mvarIsValid = False
        mvarDefaultReportDataSetReference = Nothing
        mvarValidReportDataSetReference = Nothing

        ' -- Initialise the object model
        InitaliseDocument()
    End Sub
#End Region

#Region " Private methods "
    Private Sub InitaliseDocument()
        Try
            ' Reset first so that any early exit or caught exception leaves the parameter marked
            ' invalid.
            mvarIsValid = False
            ' create node references.
            If mvarRootNode Is Nothing Then Exit Sub
            If mvarRootNode.Attributes Is Nothing Then Exit Sub
            If mvarRootNode.Attributes.Count <= 0 Then Exit Sub
            ' If the element has attributes but none called Name, the lookup yields Nothing and
            ' reading Value throws; the catch then leaves IsValid False.
            mvarName = mvarRootNode.Attributes("Name").Value

            ' A parameter that has a name but no child elements exits here and stays invalid.
            If mvarRootNode.ChildNodes Is Nothing Then Exit Sub
            If mvarRootNode.ChildNodes.Count <= 0 Then Exit Sub

            Dim myNName, upNName As String
            Dim HasLocalName As Boolean
            For Each myNode As XmlNode In mvarRootNode.ChildNodes
                myNName = myNode.Name

                ' For a prefixed element such as rd:DataType, the local part DataType is matched
                ' instead of the qualified name.
                If Not myNode.Prefix Is Nothing AndAlso myNode.Prefix <> "" Then
                    HasLocalName = Not myNode.LocalName Is Nothing AndAlso myNode.LocalName <> ""
                    If HasLocalName Then
                        myNName = myNode.LocalName
                    End If
                End If

                ' Uppercasing both sides makes the match case-insensitive, so datatype and
                ' DATATYPE are treated alike.
                upNName = myNName.ToUpper
                ' -- parse the node elements.
                If upNName = "DataType".ToUpper Then
                    mvarDataType = myNode.InnerText
                ElseIf upNName = "AllowBlank".ToUpper Then
                    ' Text that CBool cannot convert throws InvalidCastException, which abandons
                    ' the remaining children and leaves IsValid False.
                    mvarAllowBlank = CBool(myNode.InnerText)
                ElseIf upNName = "Prompt".ToUpper Then
                    mvarPromt = myNode.InnerText
                ElseIf upNName = "MultiValue".ToUpper Then
                    mvarMultiValue = CBool(myNode.InnerText)
                ElseIf upNName = "DefaultValue".ToUpper Then
                    ' -- populate the default values collection.
                    ExtractDefaultValues(myNode)
                ElseIf upNName = "ValidValues".ToUpper Then
                    ' -- populate the valid values collection.
                    ExtractValidValues(myNode)
                End If
            Next

            ' Reached only after every child has been examined; failures inside the Extract
            ' methods are caught there, so partly filled value lists can still end up marked
            ' valid.
            mvarIsValid = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads a DefaultValue element in two shapes: ParameterValues, whose ParameterValue children
    ''' each hold Value and Label elements, and Values, whose Value children carry the text
    ''' directly. A DataSetReference child is wrapped as a reference instead.
    ''' </summary>
    Private Sub ExtractDefaultValues(ByRef MyRootNode As XmlNode)
        ' Errors are swallowed here, so values added before a failure stay in the collection and
        ' InitaliseDocument carries on.
        Try
            If MyRootNode Is Nothing Then Exit Sub
            If MyRootNode.ChildNodes Is Nothing Then Exit Sub
            If MyRootNode.ChildNodes.Count <= 0 Then Exit Sub

            Dim myNName, upNName As String
            Dim HasLocalName As Boolean
            Dim myNChildName As String
            For Each myNode As XmlNode In MyRootNode.ChildNodes
                myNName = myNode.Name

                If Not myNode.Prefix Is Nothing AndAlso myNode.Prefix <> "" Then
                    HasLocalName = Not myNode.LocalName Is Nothing AndAlso myNode.LocalName <> ""
                    If HasLocalName Then
                        myNName = myNode.LocalName
                    End If
                End If

                upNName = myNName.ToUpper

                ' -- parse the node elements.
                If upNName = "ParameterValues".ToUpper Then


                    If myNode.ChildNodes.Count > 0 Then
                        For Each myNParameterValueNode As XmlNode In myNode.ChildNodes

                            ' A fresh value for each ParameterValue; its Value setter copies the
                            ' text into Label while Label is empty, so <Value>2005</Value> alone
                            ' gives value and label 2005, while a Label element in either order
                            ' sets its own label.
                            Dim myValue As New ReportParameterValue

                            If myNParameterValueNode.ChildNodes.Count > 0 Then
                                For Each myValueNode As XmlNode In myNParameterValueNode.ChildNodes

                                    ' Inner names are compared in full, uppercased but without
                                    ' prefix stripping, unlike the outer elements.
                                    myNChildName = myValueNode.Name.ToUpper

                                    If myNChildName = "Value".ToUpper Then
                                        myValue.Value = myValueNode.InnerText
                                    ElseIf myNChildName = "Label".ToUpper Then
                                        myValue.Label = myValueNode.InnerText
                                    End If

                                Next
                            End If

                            ' -- add the ReportParameterValue
                            If myValue.Value <> "" Then mvarDefaultValues.Add(myValue, False)
                        Next
                    End If


                ElseIf upNName = "Values".ToUpper Then
                    If myNode.ChildNodes.Count > 0 Then
                        For Each myNParameterValueNode As XmlNode In myNode.ChildNodes

                            ' Each child becomes one entry; for example,
                            ' <Values><Value>A</Value><Value>B</Value></Values> gives two values
                            ' labelled A and B. A Label child here produces an entry with an empty
                            ' Value, which is not added.
                            Dim myValue As New ReportParameterValue
                            myNChildName = myNParameterValueNode.Name.ToUpper

                            If myNChildName = "Value".ToUpper Then
                                myValue.Value = myNParameterValueNode.InnerText
                            ElseIf myNChildName = "Label".ToUpper Then
                                myValue.Label = myNParameterValueNode.InnerText
                            End If

                            ' -- add the ReportParameterValue
                            If myValue.Value <> "" Then mvarDefaultValues.Add(myValue, False)
                        Next
                    End If
                ElseIf upNName = "DataSetReference".ToUpper Then
                    ' A later DataSetReference element replaces an earlier one.
                    mvarDefaultReportDataSetReference = New ReportDataSetReference(Me, myNode)
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same parsing as ExtractDefaultValues, applied to a ValidValues element; it fills the
    ''' valid-values collection and the valid data set reference instead.
    ''' </summary>
    Private Sub ExtractValidValues(ByRef MyRootNode As XmlNode)
        Try
            If MyRootNode Is Nothing Then Exit Sub
            If MyRootNode.ChildNodes Is Nothing Then Exit Sub
            If MyRootNode.ChildNodes.Count <= 0 Then Exit Sub

            Dim myNName, upNName As String
            Dim HasLocalName As Boolean
            Dim myNChildName As String
            For Each myNode As XmlNode In MyRootNode.ChildNodes
                myNName = myNode.Name

                If Not myNode.Prefix Is Nothing AndAlso myNode.Prefix <> "" Then
                    HasLocalName = Not myNode.LocalName Is Nothing AndAlso myNode.LocalName <> ""
                    If HasLocalName Then
                        myNName = myNode.LocalName
                    End If
                End If

                upNName = myNName.ToUpper

                ' -- parse the node elements.
                If upNName = "ParameterValues".ToUpper Then


                    If myNode.ChildNodes.Count > 0 Then
                        For Each myNParameterValueNode As XmlNode In myNode.ChildNodes

                            Dim myValue As New ReportParameterValue

                            If myNParameterValueNode.ChildNodes.Count > 0 Then
                                For Each myValueNode As XmlNode In myNParameterValueNode.ChildNodes

                                    myNChildName = myValueNode.Name.ToUpper

                                    If myNChildName = "Value".ToUpper Then
                                        myValue.Value = myValueNode.InnerText
                                    ElseIf myNChildName = "Label".ToUpper Then
                                        myValue.Label = myValueNode.InnerText
                                    End If

                                Next
                            End If

                            ' -- add the ReportParameterValue
                            If myValue.Value <> "" Then mvarValidValues.Add(myValue, False)
                        Next
                    End If


                ElseIf upNName = "Values".ToUpper Then
                    If myNode.ChildNodes.Count > 0 Then
                        For Each myNParameterValueNode As XmlNode In myNode.ChildNodes

                            Dim myValue As New ReportParameterValue
                            myNChildName = myNParameterValueNode.Name.ToUpper

                            If myNChildName = "Value".ToUpper Then
                                myValue.Value = myNParameterValueNode.InnerText
                            ElseIf myNChildName = "Label".ToUpper Then
                                myValue.Label = myNParameterValueNode.InnerText
                            End If

                            ' -- add the ReportParameterValue
                            If myValue.Value <> "" Then mvarValidValues.Add(myValue, False)
                        Next
                    End If
                ElseIf upNName = "DataSetReference".ToUpper Then
                    mvarValidReportDataSetReference = New ReportDataSetReference(Me, myNode)
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Propeties "
    ''' <summary>
    ''' After a failed parse, Name, DataType and the value lists keep their empty defaults, so check
    ''' this before relying on them.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return mvarIsValid
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            ' Read through the owning Report, so this needs a Report to have been passed to the
            ' constructor.
            Return mvarReport.Server
        End Get
    End Property
    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return mvarName
        End Get
    End Property
    Public ReadOnly Property DataType() As String
        Get
            Return mvarDataType
        End Get
    End Property
    Public ReadOnly Property DefaultValues() As ReportParameterValues
        Get
            Return mvarDefaultValues
        End Get
    End Property
    Public ReadOnly Property ValidValues() As ReportParameterValues
        Get
            Return mvarValidValues
        End Get
    End Property
    Public ReadOnly Property DefaultReportDataSetReference() As ReportDataSetReference
        Get
            Return mvarDefaultReportDataSetReference
        End Get
    End Property
    Public ReadOnly Property ValidReportDataSetReference() As ReportDataSetReference
        Get
            Return mvarValidReportDataSetReference
        End Get
    End Property
#End Region

    Public Function GetOuterXML() As String
        Dim myOuterXML As String = ""
        ' Without a node, both XML getters return an empty string instead of failing.
        If Me.mvarRootNode Is Nothing Then Return myOuterXML
        Return mvarRootNode.OuterXml
    End Function
    Public Function GetInnerXML() As String
        Dim myInnerXML As String = ""
        If Me.mvarRootNode Is Nothing Then Return myInnerXML
        Return mvarRootNode.InnerXml
    End Function

End Class
