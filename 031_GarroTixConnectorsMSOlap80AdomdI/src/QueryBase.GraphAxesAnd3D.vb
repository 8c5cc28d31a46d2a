' Reads and writes a query's graph display settings. Each setting is kept as the "value" attribute
' of its own element under mvarItemRoot in the XML document QueryDocument, and each element is
' cached in its own field. Every getter returns a fixed default when its field is Nothing, when
' the element's first attribute is not "value", or when the text is blank or will not convert: 2
' for the graph type, False for flags, 0 for other numbers and "" for the style type. Every setter
' creates and appends its element on first use, writes the attribute, and saves the whole document
' to mvarItemFile; flags and numbers other than the graph type go through XmlConvert. The
' CPGraph2DSetting object works on an element of the same document and reaches the file through
' its OnSaveDocument event, which is honoured only while SaveCPGraph2DSetting is True.
Imports GarroTixAdomdConstants.AdomdFunctionNames
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeCustomization
Imports GarroTix.Utility
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Orion
Imports GarroTixAdomdServer2000

Partial Public Class QueryBase
      Inherits BaseObject
      Implements IQueryStatistics
      Implements IQueryTableStyle
      Implements IQueryDisplayMode, IQueryGraphStyle

#Region "Properties and Methods"

      '  <GraphType value="3"/>
      'Graph2DSetting
      ''' <summary>
      ''' Decides whether a save requested by the settings object reaches the file. Setting it
      ''' does not write anything by itself.
      ''' </summary>
      Public Property SaveCPGraph2DSetting() As Boolean
          Get
              ' Returns the flag as last assigned. The OnSaveDocument handler reads it through
              ' this property each time the event fires, so a change takes effect on the next
              ' event.
              Return mvarSaveCPGraph2DSetting
          End Get
          Set(ByVal Value As Boolean)
              ' Switching the flag back to True does not write the changes that were ignored while
              ' it was False. They reach the file only with a later save, from this handler or
              ' from any setter.
              mvarSaveCPGraph2DSetting = Value
          End Set
      End Property

#Region " Graph2DSetting related functions "
      ''' <summary>
      ''' Runs when the settings object raises OnSaveDocument and saves to the same file the
      ''' setters use.
      ''' </summary>
      Private Sub mvarCPGraph2DSetting_OnSaveDocument() Handles mvarCPGraph2DSetting.OnSaveDocument
          ' While SaveCPGraph2DSetting is False, save requests from the settings object are
          ' ignored. Its changes then stay in memory until some other setter saves the document.
          If SaveCPGraph2DSetting Then
              ' Uses the same QueryDocument and mvarItemFile pair as every setter, so the whole
              ' document is written, including the graph settings held by the properties below. An
              ' exception from Save is not caught here, so it passes back to the code that raised
              ' the event.
              QueryDocument.Save(mvarItemFile)
          End If
      End Sub

      ''' <summary>
      ''' Returns the settings object, creating its element under the root when no element with
      ''' the class name exists yet.
      ''' </summary>
      Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting Implements IQueryGraphStyle.CPGraph2DSetting
          Get
              ' GetElementsByTagName searches every descendant of the root, not only its direct
              ' children. Indexing an empty result gives Nothing, and the check below depends on
              ' that to decide whether to create the element.
              mvarItemCPGraph2DSetting = CType( _
                  mvarItemRoot.GetElementsByTagName( _
                      GetType(CPGraph2DSetting).Name)(0), _
                  System.Xml.XmlElement)
              ' The element is looked up on every read instead of being kept from the last call.
              ' An element that something else adds to the document is therefore found here before
              ' a new one would be created.
              If mvarItemCPGraph2DSetting Is Nothing Then
                  ' AppendChild accepts only a node created by the root's own document. The new
                  ' element is built through the field mvarQueryDocument, while the setters use
                  ' the QueryDocument property, so this field must hold the document that owns
                  ' mvarItemRoot.
                  mvarItemCPGraph2DSetting = _
                      mvarQueryDocument.CreateElement( _
                          GetType(CPGraph2DSetting).Name)
                  If Not mvarItemRoot Is Nothing Then
                      ' Appending the new element lets the next lookup find it, so repeated
                      ' calls do not create a second element.
                      mvarItemRoot.AppendChild(mvarItemCPGraph2DSetting)
                  End If
              End If
              ' The settings object is created only once and stays tied to the element found on
              ' the first call. Later calls look the element up again and update
              ' mvarItemCPGraph2DSetting, but they never rebind this object to it.
              If mvarCPGraph2DSetting Is Nothing Then
                  ' Assigning to mvarCPGraph2DSetting, the field named in the handler's Handles
                  ' clause, connects mvarCPGraph2DSetting_OnSaveDocument. From this point on, save
                  ' requests from this object reach that handler.
                  mvarCPGraph2DSetting = New CPGraph2DSetting(mvarItemCPGraph2DSetting)
              End If
              ' After the first call every caller gets the same instance, so a reference kept by a
              ' caller and a fresh read of the property refer to one object.
              Return mvarCPGraph2DSetting
          End Get
      End Property

      ''' <summary>
      ''' The setting is stored as the "value" attribute of the GraphType element, as in the sample
      ''' line above SaveCPGraph2DSetting. Unlike the other numeric settings here, its default is 2
      ''' rather than 0.
      ''' </summary>
      Public Property QueryGraph2DType() As Integer Implements IQueryGraphStyle.QueryGraph2DType
          Get
              ' Graph type from the "value" attribute. It is 2 when the element is missing, when
              ' the first attribute is not "value", or when the text is blank or cannot be
              ' converted.
              Dim intRetVal As Integer
              ' Returns early, so reading the property never creates the element. Only the setter
              ' adds GraphType to the document.
              If mvarItemGraphType Is Nothing Then
                  Return 2
              End If
              ' An element with no attributes at all, such as <GraphType/>, skips every check and
              ' reaches the final else, giving 2.
              If mvarItemGraphType.Attributes.Count() > 0 Then
                  ' Only the first attribute is checked. If any other attribute comes before
                  ' "value", the default is returned even though "value" exists.
                  If _
                              mvarItemGraphType. _
                                  Attributes.Item(0).Name = "value" Then
                      ' This check guards the Trim call below. The Try that follows wraps only the
                      ' conversion, so the name, Nothing and blank checks all run outside it.
                      If _
                                  mvarItemGraphType. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 2
                      End If
                      ' Text that is empty or only whitespace returns the default without trying
                      ' to parse it, so it never reaches the catch.
                      If mvarItemGraphType.Attributes.Item(0).Value.Trim() = "" Then
                          ' For example, value="   " trims to "" and returns 2 here, while value="
                          ' 3 " passes this check and goes on to conversion.
                          Return 2
                      End If
                      ' CInt also accepts the Visual Basic hexadecimal prefix, so "&H10" gives 16.
                      ' Text beyond the Int32 range, such as "3000000000", overflows into the
                      ' catch and gives 2.
                      Try
                          ' CInt follows Visual Basic conversion rules, which are looser than
                          ' the XmlConvert.ToInt32 used by the other integer settings. It reads
                          ' the text using the current culture and rounds fractions to the
                          ' nearest even number, so "2.5" gives 2 and "3.5" gives 4. Text it
                          ' cannot convert falls into the catch and gives 2.
                          intRetVal = _
                                      CInt( _
                                          mvarItemGraphType. _
                                              Attributes.Item(0). _
                                              Value)
                      Catch newErr As Exception
                          ' A conversion failure is swallowed, and the fixed default of 2 is
                          ' returned in its place.
                          intRetVal = 2
                      End Try
                  Else
                      intRetVal = 2
                  End If
              Else
                  intRetVal = 2
              End If
              ' Every path that reaches this point has assigned intRetVal, through the conversion,
              ' the catch, or one of the two else branches.
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' An existing element is reused as it is, keeping any other attributes it carries. A
              ' new one is created only while the field is Nothing.
              If mvarItemGraphType Is Nothing Then
                  mvarItemGraphType = QueryDocument.CreateElement( _
                      "GraphType")
                  ' This is the only setter here that checks the root before appending. When the
                  ' root is Nothing, the element is still created and given its attribute, but it
                  ' is not part of the document that Save then writes.
                  If Not mvarItemRoot Is Nothing Then
                      mvarItemRoot.AppendChild(mvarItemGraphType)
                  End If
              End If
              ' Value.ToString() formats with the current culture, while every other setter here
              ' uses the culture-invariant XmlConvert.ToString.
              mvarItemGraphType.SetAttribute("value", Value.ToString())
              ' Every setter writes the whole document to mvarItemFile at once, so changing five
              ' settings writes the file five times. If Save throws, the exception reaches the
              ' caller, and the attribute has already changed in memory.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' AxisXReversed value="True"
      Public Property AxisXReversed() As Boolean Implements IQueryGraphStyle.AxisXReversed
          Get
              ' Returns True only when the first attribute is "value" and holds an accepted true
              ' text. Every other case gives False.
              Dim blnRetVal As Boolean
              ' Returns before any attribute checks, so a query file without a GraphAxisXReversed
              ' element reads as not reversed.
              If mvarAxisXReversed Is Nothing Then
                  Return False
              End If
              ' <GraphAxisXReversed/> with no attributes reaches the last else and reads as False.
              If mvarAxisXReversed.Attributes.Count() > 0 Then
                  If _
                              mvarAxisXReversed. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarAxisXReversed. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      ' A value of " " stops here as False. A value such as " true " passes this
                      ' check and is accepted, because ToBoolean trims before comparing.
                      If _
                                  mvarAxisXReversed. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' XmlConvert.ToBoolean accepts only "true", "false", "1" and "0" after
                          ' trimming, and it is case-sensitive. Any other text, including "True"
                          ' with a capital T, throws and is read as False. The setter always
                          ' writes "true" or "false".
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarAxisXReversed. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          ' A bad value such as "yes" ends up here, so callers cannot tell it
                          ' apart from a stored false.
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' Unlike the QueryGraph2DType setter, this one appends without checking
              ' mvarItemRoot, so the root must be set before the first write.
              If mvarAxisXReversed Is Nothing Then
                  mvarAxisXReversed = QueryDocument.CreateElement( _
                      "GraphAxisXReversed")
                  mvarItemRoot.AppendChild(mvarAxisXReversed)
              End If
              ' SetAttribute changes an existing "value" where it stands and adds a missing one
              ' at the end. The getter reads the new value back only while "value" is the
              ' element's first attribute.
              mvarAxisXReversed.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The save writes the whole document, not just this element.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' AxisXVisible value="True"
      Public Property AxisXVisible() As Boolean Implements IQueryGraphStyle.AxisXVisible
          Get
              ' Same rules as AxisXReversed: False unless the first attribute is "value" and
              ' reads as true.
              Dim blnRetVal As Boolean
              ' A missing element reads as a hidden X axis, and it keeps reading that way until
              ' the setter writes True.
              If mvarAxisXVisible Is Nothing Then
                  Return False
              End If
              If mvarAxisXVisible.Attributes.Count() > 0 Then
                  If _
                              mvarAxisXVisible. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarAxisXVisible. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarAxisXVisible. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      ' XmlConvert.ToBoolean also accepts "1" and "0", so value="1" reads as
                      ' visible, even though the setter never writes a flag in that form.
                      Try
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarAxisXVisible. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          ' The exception is dropped without any record, so a malformed value
                          ' reads the same as a stored false.
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' The new element is kept in mvarAxisXVisible, so later reads and writes reuse it
              ' instead of creating a second GraphAxisXVisible element.
              If mvarAxisXVisible Is Nothing Then
                  mvarAxisXVisible = QueryDocument.CreateElement( _
                      "GraphAxisXVisible")
                  mvarItemRoot.AppendChild(mvarAxisXVisible)
              End If
              ' True is written as "true", the lower-case text that the getter's ToBoolean
              ' accepts.
              mvarAxisXVisible.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' Each assignment rewrites the whole file, even when the new value equals the stored
              ' one.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property


      ' AxisYReversed value="True"
      Public Property AxisYReversed() As Boolean Implements IQueryGraphStyle.AxisYReversed
          Get
              ' Same rules as AxisXReversed, read from the Y axis element.
              Dim blnRetVal As Boolean
              ' Returns before the attribute checks, so callers see a missing Y element and a
              ' stored false as the same value.
              If mvarAxisYReversed Is Nothing Then
                  Return False
              End If
              If mvarAxisYReversed.Attributes.Count() > 0 Then
                  If _
                              mvarAxisYReversed. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarAxisYReversed. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarAxisYReversed. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' The result depends only on the first attribute's text. For example,
                          ' <GraphAxisYReversed value="0"/> reads as False and value="1" reads as
                          ' True.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarAxisYReversed. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' Like the other setters apart from QueryGraph2DType, this one needs mvarItemRoot to
              ' be set before it appends the new element.
              If mvarAxisYReversed Is Nothing Then
                  mvarAxisYReversed = QueryDocument.CreateElement( _
                      "GraphAxisYReversed")
                  mvarItemRoot.AppendChild(mvarAxisYReversed)
              End If
              ' Writing "false" over "true" changes the attribute where it stands, so the getter
              ' keeps finding it first and reads the new value.
              mvarAxisYReversed.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' If the save throws, the element already holds the new value in memory, and the
              ' file still has the old one.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' AxisYVisible value="True"
      Public Property AxisYVisible() As Boolean Implements IQueryGraphStyle.AxisYVisible
          Get
              ' Same rules as AxisXReversed. A missing element reads as a hidden axis.
              Dim blnRetVal As Boolean
              ' The default matches what the setter writes for False, so an absent element and
              ' <GraphAxisYVisible value="false"/> read alike.
              If mvarAxisYVisible Is Nothing Then
                  Return False
              End If
              If mvarAxisYVisible.Attributes.Count() > 0 Then
                  If _
                              mvarAxisYVisible. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarAxisYVisible. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarAxisYVisible. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' For example, value="0" reads as hidden and value="true" reads as
                          ' visible, while value="Yes" throws and reads as hidden.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarAxisYVisible. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' The tag is GraphAxisYVisible, with a Graph prefix the property name does not have.
              ' A document that uses the bare property name as its tag is not matched by this
              ' setter.
              If mvarAxisYVisible Is Nothing Then
                  mvarAxisYVisible = QueryDocument.CreateElement( _
                      "GraphAxisYVisible")
                  mvarItemRoot.AppendChild(mvarAxisYVisible)
              End If
              mvarAxisYVisible.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' ClusterOverlap value="-2"
      Public Property ClusterOverlap() As Integer Implements IQueryGraphStyle.ClusterOverlap
          Get
              ' Signed integer; the comment above shows -2 as a valid value. It is 0 when
              ' missing, blank or unreadable.
              Dim intRetVal As Integer
              ' Returns before the attribute checks, so a missing GraphClusterOverlap element
              ' gives 0, the same as a stored "0".
              If mvarClusterOverlap Is Nothing Then
                  Return 0
              End If
              If mvarClusterOverlap.Attributes.Count() > 0 Then
                  If _
                              mvarClusterOverlap. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarClusterOverlap. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarClusterOverlap. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return 0
                      End If
                      ' For example, value="-2", as in the sample above, reads back as -2, and
                      ' value="-0" reads as 0.
                      Try
                          ' XmlConvert.ToInt32 ignores the culture and rejects fractions and
                          ' values outside the Int32 range. For example, "1.5" and "2147483648"
                          ' both fall into the catch and read as 0.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarClusterOverlap. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          ' Any conversion failure gives 0, which is also a legal stored value, so
                          ' callers cannot tell a bad value from a real zero.
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' The new element is cached in mvarClusterOverlap, so the next read finds it without
              ' searching the document.
              If mvarClusterOverlap Is Nothing Then
                  mvarClusterOverlap = QueryDocument.CreateElement( _
                      "GraphClusterOverlap")
                  mvarItemRoot.AppendChild(mvarClusterOverlap)
              End If
              ' XmlConvert.ToString writes -2 as "-2" in every culture, which is the form the
              ' getter's ToInt32 reads back.
              mvarClusterOverlap.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' ClusterWidth value="0"
      Public Property ClusterWidth() As Integer Implements IQueryGraphStyle.ClusterWidth
          Get
              ' Integer read with the same rules as ClusterOverlap, defaulting to 0.
              Dim intRetVal As Integer
              ' A missing GraphClusterWidth element gives 0, the value shown in the sample above.
              If mvarClusterWidth Is Nothing Then
                  Return 0
              End If
              If mvarClusterWidth.Attributes.Count() > 0 Then
                  If _
                              mvarClusterWidth. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarClusterWidth. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarClusterWidth. _
                                      Attributes.Item(0).Value. _
                                      Trim() = "" Then
                          Return 0
                      End If
                      Try
                          ' XmlConvert.ToInt32 allows whitespace around the digits and a leading
                          ' sign, so " 7 " reads as 7 and "+3" as 3, while "7px" falls into the
                          ' catch.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarClusterWidth. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' Like most setters here, this one needs mvarItemRoot to be set before the first
              ' write, because there is no check on the root before AppendChild.
              If mvarClusterWidth Is Nothing Then
                  mvarClusterWidth = QueryDocument.CreateElement( _
                      "GraphClusterWidth")
                  mvarItemRoot.AppendChild(mvarClusterWidth)
              End If
              mvarClusterWidth.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The file is written once per assignment, so setting ClusterWidth and
              ' ClusterOverlap one after the other writes it twice.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property


      ' DrawGradient value="True"
      Public Property DrawGradient() As Boolean Implements IQueryGraphStyle.DrawGradient
          Get
              ' False unless the first attribute is "value" and reads as true.
              Dim blnRetVal As Boolean
              ' A missing GraphDrawGradient element reads as no gradient.
              If mvarDrawGradient Is Nothing Then
                  Return False
              End If
              If mvarDrawGradient.Attributes.Count() > 0 Then
                  If _
                              mvarDrawGradient. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarDrawGradient. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarDrawGradient. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' value="True", the form shown in the sample above, is rejected by the
                          ' case-sensitive ToBoolean and reads as False. The setter's own "true"
                          ' reads as True.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarDrawGradient. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' The element is created under the tag GraphDrawGradient, and only while the cached
              ' field is Nothing.
              If mvarDrawGradient Is Nothing Then
                  mvarDrawGradient = QueryDocument.CreateElement( _
                      "GraphDrawGradient")
                  mvarItemRoot.AppendChild(mvarDrawGradient)
              End If
              ' Boolean values are written as "true" or "false", the only texts the setter
              ' produces.
              mvarDrawGradient.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property


      ' QueryStyleType_Graph value="Graph2D"
      Public Property QueryStyleType_Graph() As String
          Get
              ' Style type as text. It is "" when missing or blank, so callers cannot tell a
              ' blank value from an absent one.
              Dim strRetVal As String
              ' Returns "" rather than Nothing, so callers can compare the result with a string
              ' without checking for Nothing first.
              If mvarItemQueryStyleType_Graph Is Nothing Then
                  Return ""
              End If
              If mvarItemQueryStyleType_Graph.Attributes.Count() > 0 Then
                  If _
                              mvarItemQueryStyleType_Graph. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarItemQueryStyleType_Graph. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return ""
                      End If
                      If _
                                  mvarItemQueryStyleType_Graph. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return ""
                      End If
                      ' For value="Graph2D", as in the sample above, the text comes back unchanged
                      ' as "Graph2D".
                      Try
                          ' The value is returned untrimmed, so " Graph2D " keeps its spaces,
                          ' while text that is only whitespace returns "".
                          strRetVal = _
                                      mvarItemQueryStyleType_Graph. _
                                          Attributes.Item(0).Value
                      Catch newErr As Exception
                          strRetVal = ""
                      End Try
                  Else
                      strRetVal = ""
                  End If
              Else
                  strRetVal = ""
              End If
              Return strRetVal
          End Get
          Set(ByVal Value As String)
              If mvarItemQueryStyleType_Graph Is Nothing Then
                  ' The element tag is "GraphStyleType", which differs from the property name. A
                  ' document that uses the property name as the tag is not matched by this
                  ' setter.
                  mvarItemQueryStyleType_Graph = QueryDocument. _
                      CreateElement( _
                          "GraphStyleType")
                  ' This setter also needs mvarItemRoot to be set before the first write, because
                  ' there is no check on the root before AppendChild.
                  mvarItemRoot.AppendChild(mvarItemQueryStyleType_Graph)
              End If
              ' The string is stored as given, with no trimming or checking.
              mvarItemQueryStyleType_Graph.SetAttribute("value", Value)
              ' The whole document is saved, so this also writes any other pending in-memory
              ' changes.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property


      ' DrawHatched value="True"
      Public Property DrawHatched() As Boolean Implements IQueryGraphStyle.DrawHatched
          Get
              ' False unless the first attribute is "value" and reads as true.
              Dim blnRetVal As Boolean
              ' A missing GraphDrawHatched element reads as no hatching.
              If mvarDrawHatched Is Nothing Then
                  Return False
              End If
              If mvarDrawHatched.Attributes.Count() > 0 Then
                  If _
                              mvarDrawHatched. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarDrawHatched. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarDrawHatched. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' Surrounding whitespace is tolerated, so value=" 1 " reads as True, and
                          ' value="on" falls into the catch as False.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarDrawHatched. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' The element is created under the tag GraphDrawHatched and appended to the root,
              ' which must already be set.
              If mvarDrawHatched Is Nothing Then
                  mvarDrawHatched = QueryDocument.CreateElement( _
                      "GraphDrawHatched")
                  mvarItemRoot.AppendChild(mvarDrawHatched)
              End If
              mvarDrawHatched.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The save follows the attribute change, so after a failed save, reads still return
              ' the new value.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property


      ' GridLinesAxisX value="True"
      Public Property GridLinesAxisX() As Boolean Implements IQueryGraphStyle.GridLinesAxisX
          Get
              ' Gridlines on the X axis are off unless the stored text reads as true.
              Dim blnRetVal As Boolean
              ' With no GraphGridLinesAxisX element the getter returns False without reading the
              ' document.
              If mvarGridLinesAxisX Is Nothing Then
                  Return False
              End If
              If mvarGridLinesAxisX.Attributes.Count() > 0 Then
                  If _
                              mvarGridLinesAxisX. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarGridLinesAxisX. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarGridLinesAxisX. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' For the sample value="True" above, the capital T makes ToBoolean
                          ' throw, so it reads as False. Only "true" or "1" turn the gridlines on.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarGridLinesAxisX. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' The new element GraphGridLinesAxisX is cached so that later reads go straight to
              ' it.
              If mvarGridLinesAxisX Is Nothing Then
                  mvarGridLinesAxisX = QueryDocument.CreateElement( _
                      "GraphGridLinesAxisX")
                  mvarItemRoot.AppendChild(mvarGridLinesAxisX)
              End If
              mvarGridLinesAxisX.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The X and Y gridline settings are saved separately, so changing both writes the
              ' file twice.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' GridLinesAxisY value="False"
      Public Property GridLinesAxisY() As Boolean Implements IQueryGraphStyle.GridLinesAxisY
          Get
              ' Gridlines on the Y axis are off unless the stored text reads as true.
              Dim blnRetVal As Boolean
              ' The default False matches the sample value above, so a missing GraphGridLinesAxisY
              ' element and the sample read alike.
              If mvarGridLinesAxisY Is Nothing Then
                  Return False
              End If
              If mvarGridLinesAxisY.Attributes.Count() > 0 Then
                  If _
                              mvarGridLinesAxisY. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarGridLinesAxisY. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarGridLinesAxisY. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' For example, value="0" reads as False, and value="false " also reads
                          ' as False because ToBoolean trims it.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarGridLinesAxisY. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' Only the first write creates GraphGridLinesAxisY. Later writes reuse the cached
              ' element and change its "value" attribute.
              If mvarGridLinesAxisY Is Nothing Then
                  mvarGridLinesAxisY = QueryDocument.CreateElement( _
                      "GraphGridLinesAxisY")
                  mvarItemRoot.AppendChild(mvarGridLinesAxisY)
              End If
              mvarGridLinesAxisY.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' Each assignment rewrites the whole file, even when the new value equals the stored
              ' one.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' Offset value="2"
      Public Property Offset() As Integer Implements IQueryGraphStyle.Offset
          Get
              ' Integer read with XmlConvert.ToInt32 rules, defaulting to 0.
              Dim intRetVal As Integer
              ' A missing GraphOffset element gives 0, not the 2 shown in the sample above.
              If mvarOffset Is Nothing Then
                  Return 0
              End If
              If mvarOffset.Attributes.Count() > 0 Then
                  If _
                              mvarOffset. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarOffset. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarOffset. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return 0
                      End If
                      Try
                          ' value="2" reads as 2, while "2.0" is rejected by ToInt32 and reads as
                          ' 0.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarOffset. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' The tag is GraphOffset, with a Graph prefix the property name does not have.
              If mvarOffset Is Nothing Then
                  mvarOffset = QueryDocument.CreateElement( _
                      "GraphOffset")
                  mvarItemRoot.AppendChild(mvarOffset)
              End If
              ' An offset of -5 is stored as "-5" and reads back as -5, so negative offsets
              ' survive a save and reload.
              mvarOffset.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' Show3D value="False"
      Public Property Show3D() As Boolean Implements IQueryGraphStyle.Show3D
          Get
              ' 3D view is off unless the stored text reads as true.
              Dim blnRetVal As Boolean
              ' A missing GraphShow3D element reads as 3D off, which matches the sample value
              ' above.
              If mvarShow3D Is Nothing Then
                  Return False
              End If
              If mvarShow3D.Attributes.Count() > 0 Then
                  If _
                              mvarShow3D. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarShow3D. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return False
                      End If
                      If _
                                  mvarShow3D. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return False
                      End If
                      Try
                          ' Only "true" or "1", with optional surrounding whitespace, turn 3D on.
                          ' The sample text "False" throws and reads as off, which happens to
                          ' match its meaning.
                          blnRetVal = _
                                      Xml.XmlConvert. _
                                          ToBoolean( _
                                          mvarShow3D. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          blnRetVal = False
                      End Try
                  Else
                      blnRetVal = False
                  End If
              Else
                  blnRetVal = False
              End If
              Return blnRetVal
          End Get
          Set(ByVal Value As Boolean)
              ' Like the other setters here except QueryGraph2DType, this one appends without
              ' checking the root, so mvarItemRoot must be set first.
              If mvarShow3D Is Nothing Then
                  mvarShow3D = QueryDocument.CreateElement( _
                      "GraphShow3D")
                  mvarItemRoot.AppendChild(mvarShow3D)
              End If
              mvarShow3D.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The depth, elevation, rotation and shading settings below are saved separately
              ' from this flag, so each change writes the file again.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' Show3DDepth value="0"
      Public Property Show3DDepth() As Integer Implements IQueryGraphStyle.Show3DDepth
          Get
              ' Integer depth, 0 when missing, blank or unreadable.
              Dim intRetVal As Integer
              ' A missing GraphShow3DDepth element gives 0, as in the sample above.
              If mvarShow3DDepth Is Nothing Then
                  Return 0
              End If
              If mvarShow3DDepth.Attributes.Count() > 0 Then
                  If _
                              mvarShow3DDepth. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarShow3DDepth. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarShow3DDepth. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return 0
                      End If
                      Try
                          ' value="15" reads as 15, and value="15.5" falls into the catch and
                          ' reads as 0, because ToInt32 rejects fractions.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarShow3DDepth. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' The new element is cached in mvarShow3DDepth, so later reads use it without
              ' searching the root.
              If mvarShow3DDepth Is Nothing Then
                  mvarShow3DDepth = QueryDocument.CreateElement( _
                      "GraphShow3DDepth")
                  mvarItemRoot.AppendChild(mvarShow3DDepth)
              End If
              mvarShow3DDepth.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The depth is written as digits, with no check on its range, and the whole document
              ' is then saved.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property


      ' Show3DElevation value="0"
      Public Property Show3DElevation() As Integer Implements IQueryGraphStyle.Show3DElevation
          Get
              ' Integer elevation, 0 when missing, blank or unreadable.
              Dim intRetVal As Integer
              ' A missing GraphShow3DElevation element gives 0, the value shown in the sample
              ' above.
              If mvarShow3DElevation Is Nothing Then
                  Return 0
              End If
              If mvarShow3DElevation.Attributes.Count() > 0 Then
                  If _
                              mvarShow3DElevation. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarShow3DElevation. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarShow3DElevation. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return 0
                      End If
                      Try
                          ' value="-30" reads as -30, and value="30°" falls into the catch as 0.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarShow3DElevation. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' The tag always has the Graph prefix, here GraphShow3DElevation, which the property
              ' name does not have.
              If mvarShow3DElevation Is Nothing Then
                  mvarShow3DElevation = _
                      QueryDocument.CreateElement( _
                          "GraphShow3DElevation")
                  mvarItemRoot.AppendChild(mvarShow3DElevation)
              End If
              mvarShow3DElevation.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' Each assignment writes the file, even when the elevation is unchanged.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ' Show3DRotation value = "0"
      Public Property Show3DRotation() As Integer Implements IQueryGraphStyle.Show3DRotation
          Get
              ' Integer rotation, 0 when missing, blank or unreadable.
              Dim intRetVal As Integer
              ' A missing GraphShow3DRotation element gives 0, as in the sample above.
              If mvarShow3DRotation Is Nothing Then
                  Return 0
              End If
              If mvarShow3DRotation.Attributes.Count() > 0 Then
                  If _
                              mvarShow3DRotation. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarShow3DRotation. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarShow3DRotation. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return 0
                      End If
                      Try
                          ' value=" 45 " reads as 45 because ToInt32 allows surrounding
                          ' whitespace, while "45,0" falls into the catch and reads as 0.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarShow3DRotation. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' Only the first write creates GraphShow3DRotation. Later writes update the cached
              ' element.
              If mvarShow3DRotation Is Nothing Then
                  mvarShow3DRotation = QueryDocument.CreateElement( _
                      "GraphShow3DRotation")
                  mvarItemRoot.AppendChild(mvarShow3DRotation)
              End If
              ' XmlConvert writes any Int32, so 360 and -360 are stored as given, with no range
              ' check.
              mvarShow3DRotation.SetAttribute( _
                  "value", _
                  System.Xml.XmlConvert.ToString(Value))
              ' The whole document is written, including the element just created on a first
              ' write.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

      ''' <summary>
      ''' Shading stored as an integer in the "value" attribute of GraphShow3DShading. It follows
      ''' the same read and write rules as the other 3D settings and defaults to 0.
      ''' </summary>
      Public Property Show3DShading() As Integer Implements IQueryGraphStyle.Show3DShading
          Get
              Dim intRetVal As Integer
              ' Returns before any attribute checks, so a missing GraphShow3DShading element gives
              ' 0.
              If mvarShow3DShading Is Nothing Then
                  Return 0
              End If
              If mvarShow3DShading.Attributes.Count() > 0 Then
                  If _
                              mvarShow3DShading. _
                                  Attributes.Item(0).Name = "value" Then
                      If _
                                  mvarShow3DShading. _
                                      Attributes.Item(0).Value Is Nothing Then
                          Return 0
                      End If
                      If _
                                  mvarShow3DShading. _
                                      Attributes.Item(0).Value.Trim() = "" Then
                          Return 0
                      End If
                      Try
                          ' value="3" reads as 3, while a value above 2147483647 overflows ToInt32
                          ' and falls into the catch as 0.
                          intRetVal = _
                                      Xml.XmlConvert. _
                                          ToInt32( _
                                          mvarShow3DShading. _
                                              Attributes.Item(0).Value)
                      Catch newErr As Exception
                          intRetVal = 0
                      End Try
                  Else
                      intRetVal = 0
                  End If
              Else
                  intRetVal = 0
              End If
              Return intRetVal
          End Get
          Set(ByVal Value As Integer)
              ' The new element is appended to mvarItemRoot, which must already be set.
              If mvarShow3DShading Is Nothing Then
                  mvarShow3DShading = QueryDocument.CreateElement( _
                      "GraphShow3DShading")
                  mvarItemRoot.AppendChild(mvarShow3DShading)
              End If
              ' Xml.XmlConvert names the same XmlConvert class that the other setters reach
              ' through System.Xml.
              mvarShow3DShading.SetAttribute( _
                  "value", _
                  Xml.XmlConvert.ToString(Value))
              ' As with the other settings, the file is written on every assignment.
              QueryDocument.Save(mvarItemFile)
          End Set
      End Property

#End Region


#End Region

End Class
