' Builds the cube's metadata: dimensions come either from the dimensions schema rowset of the
' active connection or from an ADOMD CubeDef, and cube-level properties are copied from a CubeDef.
' Each new Dimension is filled, then asked to extract its own hierarchies, and only then added to
' the shared mvarDimensions collection, so a failure in that step keeps the dimension out. The
' CubeDef path also joins every dimension, hierarchy and level name into " || "-separated strings
' on the cube. A language setting maps to a CultureInfo held in mvarCulture.
Imports GarroTix.Connectors.MSOlap80.Constants

Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization

#Region " Private members "
#End Region


#Region " Metadata Extraction "

#Region " Dimensions & Hierarchies & Levels Metadata "

    ''' <summary>
    ''' Fills the dimension collection from the dimensions schema rowset. Exceptions are passed on
    ''' to the caller: a bad conversion in any row ends the loop, and dimensions added before that row
    ''' stay in the collection.
    ''' </summary>
    Friend Sub ExtractDimensions()
        Dim Row As DataRow
        Dim TempDimension As Dimension
        Dim AdomdDimensions As DataTable = Nothing
        Dim restrictions() As String
        Try

            ' New String(4) gives five slots, indices 0 to 4. By position the first restricts the
            ' catalog to this cube's database and the third restricts the cube to this cube's
            ' Name; slots left Nothing put no restriction on that column.
            restrictions = New String(4) {}
            restrictions(0) = Database.Name
            restrictions(1) = Nothing
            restrictions(2) = Name
            restrictions(3) = Nothing
            restrictions(4) = Nothing

            ' Without a connection nothing is queried and the collection stays empty, though the
            ' Finally below still makes sure it exists.
            If Database.ActiveConnection Is Nothing Then Exit Sub

            ' Only the first table of the returned DataSet is read; it holds one row per dimension
            ' of this cube.
            AdomdDimensions = Database.ActiveConnection.GetSchemaDataSet(Microsoft.AnalysisServices.AdomdClient.AdomdSchemaGuid.Dimensions, restrictions).Tables(0)

            If AdomdDimensions Is Nothing Then Exit Sub
            If AdomdDimensions.Rows Is Nothing Then Exit Sub
            ' An empty rowset adds no dimensions; this is a normal return, not an error.
            If AdomdDimensions.Rows.Count <= 0 Then Exit Sub

            ' The two loops differ only in columns: the ORACLE branch never reads IS_READWRITE or
            ' DIMENSION_IS_VISIBLE, and it sets IsVisible itself.
            If ServerType <> OlapServerType.ORACLE Then
                For Each Row In AdomdDimensions.Rows
                    TempDimension = New Dimension(Me)
                    ' Each column is checked for DBNull first, so a null leaves that Dimension
                    ' property at its default. CType, CInt and CBool throw on a value they cannot
                    ' convert, and the Catch below passes that on.
                    If Not IsDBNull(Row("DIMENSION_NAME")) Then TempDimension.Name = CType(Row("DIMENSION_NAME"), String)
                    If Not IsDBNull(Row("DIMENSION_UNIQUE_NAME")) Then TempDimension.UniqueName = CType(Row("DIMENSION_UNIQUE_NAME"), String)
                    If Not IsDBNull(Row("DIMENSION_TYPE")) Then
                        ' The one DIMENSION_TYPE value is stored as both Type and SubType, so both
                        ' start out equal.
                        TempDimension.Type = CType(Row("DIMENSION_TYPE"), DimensionTypeEnum)
                        TempDimension.SubType = CType(Row("DIMENSION_TYPE"), DimensionTypeEnum)
                    End If
                    If Not IsDBNull(Row("DIMENSION_CARDINALITY")) Then
                        TempDimension.Cardinality = CInt(Row("DIMENSION_CARDINALITY"))
                        TempDimension.MembersCardinality = CInt(Row("DIMENSION_CARDINALITY"))
                    End If
                    If Not IsDBNull(Row("DIMENSION_ORDINAL")) Then
                        TempDimension.OrdinalNumber = CInt(Row("DIMENSION_ORDINAL"))
                        TempDimension.Ordinal = CInt(Row("DIMENSION_ORDINAL"))
                    End If
                    If Not IsDBNull(Row("DEFAULT_HIERARCHY")) Then TempDimension.DefaultHierarchyName = CStr(Row("DEFAULT_HIERARCHY"))
                    If Not IsDBNull(Row("IS_VIRTUAL")) Then TempDimension.IsVirtual = CBool(Row("IS_VIRTUAL"))
                    If Not IsDBNull(Row("IS_READWRITE")) Then TempDimension.IsReadWrite = CBool(Row("IS_READWRITE"))
                    If Not IsDBNull(Row("DIMENSION_IS_VISIBLE")) Then TempDimension.IsVisible = CBool(Row("DIMENSION_IS_VISIBLE"))

                    ' Hierarchies are extracted before Add; if that call throws, this dimension is
                    ' never added while earlier ones stay.
                    TempDimension.ExtractHierarchies()
                    mvarDimensions.Add(TempDimension)
                Next
            Else
                For Each Row In AdomdDimensions.Rows
                    TempDimension = New Dimension(Me)
                    If Not IsDBNull(Row("DIMENSION_NAME")) Then TempDimension.Name = CType(Row("DIMENSION_NAME"), String)
                    If Not IsDBNull(Row("DIMENSION_UNIQUE_NAME")) Then TempDimension.UniqueName = CType(Row("DIMENSION_UNIQUE_NAME"), String)
                    If Not IsDBNull(Row("DIMENSION_TYPE")) Then
                        TempDimension.Type = CType(Row("DIMENSION_TYPE"), DimensionTypeEnum)
                        TempDimension.SubType = CType(Row("DIMENSION_TYPE"), DimensionTypeEnum)
                    End If
                    If Not IsDBNull(Row("DIMENSION_CARDINALITY")) Then
                        TempDimension.Cardinality = CInt(Row("DIMENSION_CARDINALITY"))
                        TempDimension.MembersCardinality = CInt(Row("DIMENSION_CARDINALITY"))
                    End If
                    If Not IsDBNull(Row("DIMENSION_ORDINAL")) Then
                        TempDimension.OrdinalNumber = CInt(Row("DIMENSION_ORDINAL"))
                        TempDimension.Ordinal = CInt(Row("DIMENSION_ORDINAL"))
                    End If
                    If Not IsDBNull(Row("DEFAULT_HIERARCHY")) Then TempDimension.DefaultHierarchyName = CStr(Row("DEFAULT_HIERARCHY"))
                    If Not IsDBNull(Row("IS_VIRTUAL")) Then TempDimension.IsVirtual = CBool(Row("IS_VIRTUAL"))
                    ' Visibility is not read from the rowset in this branch, so every dimension
                    ' found here is marked visible.
                    TempDimension.IsVisible = True

                    TempDimension.ExtractHierarchies()
                    mvarDimensions.Add(TempDimension)
                Next
            End If

        Catch ex As Exception
            ' A bare Throw passes on the same exception with its original stack trace.
            Throw
        Finally
            ' Exit Sub inside the Try still runs this Finally, so after any call, including an
            ' early return or an exception, mvarDimensions is never Nothing.
            If mvarDimensions Is Nothing Then mvarDimensions = New Dimensions(Me)
            ' The rows of the schema table are cleared once the dimensions are built; the
            ' Dimension objects keep copies of the values they need.
            If AdomdDimensions IsNot Nothing Then AdomdDimensions.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' The CubeDef overload fills the collection only when it is empty, so a second call with
    ''' dimensions already loaded changes nothing, including the CubeAll strings. MyAdomdObject is
    ''' passed ByRef but never reassigned here.
    ''' </summary>
    Friend Sub ExtractDimensions(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.CubeDef)
        Dim AllDimensions As String = ""
        Dim AllHierarchies As String = ""
        Dim AllLevels As String = ""
        Dim TempDimension As Dimension
        Dim TempAdomdDimension As Microsoft.AnalysisServices.AdomdClient.Dimension
        Dim TempAdomdProperty As Microsoft.AnalysisServices.AdomdClient.Property
        ' The collection is created before any early return, so callers can rely on it existing
        ' even when MyAdomdObject is Nothing or has no dimensions.
        If mvarDimensions Is Nothing Then mvarDimensions = New Dimensions(Me)

        If MyAdomdObject Is Nothing Then
            Exit Sub
        End If

        If MyAdomdObject.Dimensions Is Nothing Then
            Exit Sub
        End If
        If MyAdomdObject.Dimensions.Count <= 0 Then
            Exit Sub
        End If

        '*** Populate Dimensions  ***
        If mvarDimensions.Count = 0 Then

            For Each TempAdomdDimension In MyAdomdObject.Dimensions
                TempDimension = New Dimension(Me, TempAdomdDimension.Name, TempAdomdDimension.UniqueName)
                TempDimension.Description = TempAdomdDimension.Description
                ' HierarchyCount is taken straight from the ADOMD hierarchy count, before
                ' ExtractHierarchies runs.
                TempDimension.HierarchyCount = TempAdomdDimension.Hierarchies.Count
                Try
                    ' WriteEnabled is skipped for Essbase servers. If reading it throws,
                    ' IsWriteEnabled keeps its default.
                    If Not Server.IsEssbase Then TempDimension.IsWriteEnabled = TempAdomdDimension.WriteEnabled
                Catch ex As Exception 'Dimension w/o attributes will be private - no write enabled
                End Try
                TempDimension.IsPrivate = False
                Try
                    ' The shared flag is read from the first hierarchy's DIMENSION_IS_SHARED
                    ' property. A dimension with no hierarchies or no such property throws here,
                    ' the exception is swallowed and IsShared keeps its default.
                    If Not Server.IsEssbase Then TempDimension.IsShared = CBool(TempAdomdDimension.Hierarchies(0).Properties("DIMENSION_IS_SHARED").Value)
                Catch ex As Exception
                End Try
                ' Every name is followed by the four-character separator " || "; the trailing one
                ' is cut off after the loop.
                AllDimensions = AllDimensions & TempDimension.UniqueName & " || "

                If Not TempAdomdDimension.Properties Is Nothing Then
                    If TempAdomdDimension.Properties.Count > 0 Then
                        Dim TempAdomdPropertyName As String
                        ' Each known property name is looked up again by name to read its value.
                        ' Values found here overwrite what was set above. Names not listed,
                        ' including DESCRIPTION, CUBE_CAPTION-like entries and any others, are
                        ' ignored, and Caption is set only from DIMENSION_CAPTION.
                        For Each TempAdomdProperty In TempAdomdDimension.Properties
                            TempAdomdPropertyName = TempAdomdProperty.Name
                            If TempAdomdPropertyName = "DIMENSION_CAPTION" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("DIMENSION_CAPTION").Value) Then TempDimension.Caption = CStr(TempAdomdDimension.Properties("DIMENSION_CAPTION").Value)

                            ElseIf TempAdomdPropertyName = "DIMENSION_TYPE" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("DIMENSION_TYPE").Value) Then
                                    ' As in the rowset path, one DIMENSION_TYPE value sets both
                                    ' Type and SubType; a value CType cannot convert throws out of
                                    ' this method, since only the two reads above are guarded.
                                    TempDimension.Type = CType(TempAdomdDimension.Properties("DIMENSION_TYPE").Value, DimensionTypeEnum)
                                    TempDimension.SubType = CType(TempAdomdDimension.Properties("DIMENSION_TYPE").Value, DimensionTypeEnum)
                                End If

                            ElseIf TempAdomdPropertyName = "DIMENSION_CARDINALITY" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("DIMENSION_CARDINALITY").Value) Then
                                    TempDimension.Cardinality = CInt(TempAdomdDimension.Properties("DIMENSION_CARDINALITY").Value)
                                    TempDimension.MembersCardinality = CInt(TempAdomdDimension.Properties("DIMENSION_CARDINALITY").Value)
                                End If

                            ElseIf TempAdomdPropertyName = "DIMENSION_ORDINAL" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("DIMENSION_ORDINAL").Value) Then
                                    TempDimension.OrdinalNumber = CInt(TempAdomdDimension.Properties("DIMENSION_ORDINAL").Value)
                                    TempDimension.Ordinal = CInt(TempAdomdDimension.Properties("DIMENSION_ORDINAL").Value)
                                End If

                            ElseIf TempAdomdPropertyName = "DEFAULT_HIERARCHY" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("DEFAULT_HIERARCHY").Value) Then TempDimension.DefaultHierarchyName = CStr(TempAdomdDimension.Properties("DEFAULT_HIERARCHY").Value)

                            ElseIf TempAdomdPropertyName = "DESCRIPTION" Then
                                'do nothing - is covered in adomd object

                            ElseIf TempAdomdPropertyName = "IS_VIRTUAL" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("IS_VIRTUAL").Value) Then TempDimension.IsVirtual = CBool(TempAdomdDimension.Properties("IS_VIRTUAL").Value)

                            ElseIf TempAdomdPropertyName = "IS_READWRITE" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("IS_READWRITE").Value) Then TempDimension.IsReadWrite = CBool(TempAdomdDimension.Properties("IS_READWRITE").Value)

                            ElseIf TempAdomdPropertyName = "DIMENSION_IS_VISIBLE" Then
                                If Not IsDBNull(TempAdomdDimension.Properties("DIMENSION_IS_VISIBLE").Value) Then TempDimension.IsVisible = CBool(TempAdomdDimension.Properties("DIMENSION_IS_VISIBLE").Value)

                            End If
                        Next
                    End If
                End If


                ' The dimension's DimensionAllHierarchies and DimensionAllLevels are read only
                ' after this call, once its hierarchies have been extracted from the ADOMD
                ' dimension.
                TempDimension.ExtractHierarchies(TempAdomdDimension)
                mvarDimensions.Add(TempDimension)
                AllHierarchies = AllHierarchies & TempDimension.DimensionAllHierarchies & " || "
                AllLevels = AllLevels & TempDimension.DimensionAllLevels & " || "
            Next
            ' The loop ran at least once because Count > 0 was checked, so each string ends with "
            ' || " and cutting four characters cannot go negative. Example: dimensions [A] and [B]
            ' give "[A] || [B] || ", length 14; Substring(0, 10) leaves "[A] || [B]".
            Me.CubeAllDimensions = AllDimensions.Substring(0, AllDimensions.Length - 4)
            Me.CubeAllHierarchies = AllHierarchies.Substring(0, AllHierarchies.Length - 4)
            Me.CubeAllLevels = AllLevels.Substring(0, AllLevels.Length - 4)
        End If


    End Sub

#End Region

#End Region

#Region " Core Properties and Methods "

    ''' <summary>
    ''' Stores the CubeDef in mvarAdomdCube, copies description and caption, sets mvarIsCube from
    ''' the ADOMD cube type, then maps known CUBE_* schema properties onto this cube.
    ''' </summary>
    Friend Sub SetAdomdDefinition(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.CubeDef)
        Dim TempAdomdProperty As Microsoft.AnalysisServices.AdomdClient.Property
        Dim TempAdomdPropertyName As String
        Dim TempAdomdPropertyValue As String

        If MyAdomdObject Is Nothing Then Exit Sub
        ' Every exception in this block is swallowed, so a bad property value ends the loop
        ' silently and only the properties set before it keep their new values.
        Try
            mvarAdomdCube = MyAdomdObject
            Me.Description = MyAdomdObject.Description
            Me.Caption = MyAdomdObject.Caption

            ' The flag starts at False and only CubeType.Cube turns it on, so any other type,
            ' including ones not listed, leaves it False.
            mvarIsCube = False
            Select Case mvarAdomdCube.Type
                Case Microsoft.AnalysisServices.AdomdClient.CubeType.Cube
                    mvarIsCube = True
                Case Microsoft.AnalysisServices.AdomdClient.CubeType.Dimension
                    mvarIsCube = False
                Case Microsoft.AnalysisServices.AdomdClient.CubeType.Unknown
                    mvarIsCube = False
            End Select


            '*** Populate properties   ***
            If Not MyAdomdObject.Properties Is Nothing Then
                If MyAdomdObject.Properties.Count > 0 Then

                    For Each TempAdomdProperty In MyAdomdObject.Properties
                        TempAdomdPropertyName = TempAdomdProperty.Name
                        If TempAdomdPropertyName = "CUBE_TYPE" Then

                            ' CStr on a DBNull value throws, which the outer Catch swallows,
                            ' ending the property loop. A string other than the four listed leaves
                            ' Type unchanged.
                            TempAdomdPropertyValue = CStr(MyAdomdObject.Properties("CUBE_TYPE").Value)
                            If TempAdomdPropertyValue = "CUBE" Then
                                Me.Type = CubeType.Standard
                            ElseIf TempAdomdPropertyValue = "DIMENSION" Then
                                Me.Type = CubeType.Dimension
                            ElseIf TempAdomdPropertyValue = "VIRTUAL CUBE" Then
                                Me.Type = CubeType.Virtual
                            ElseIf TempAdomdPropertyValue = "MEMORY CUBE" Then
                                Me.Type = CubeType.Memory
                            End If

                        ElseIf TempAdomdPropertyName = "CREATED_ON" Then
                            ' CDate converts the provider's value; a value it cannot convert
                            ' throws and ends the loop as above.
                            If Not IsDBNull(MyAdomdObject.Properties("CREATED_ON").Value) Then Me.CreatedOn = CDate(MyAdomdObject.Properties("CREATED_ON").Value)

                        ElseIf TempAdomdPropertyName = "LAST_SCHEMA_UPDATE" Then
                            If Not IsDBNull(MyAdomdObject.Properties("LAST_SCHEMA_UPDATE").Value) Then Me.LastShemaUpdate = CDate(MyAdomdObject.Properties("LAST_SCHEMA_UPDATE").Value)

                        ElseIf TempAdomdPropertyName = "SCHEMA_UPDATED_BY" Then
                            ' The "" & prefix turns the converted value into a string
                            ' concatenation, giving "" rather than Nothing if CStr returns
                            ' Nothing.
                            If Not IsDBNull(MyAdomdObject.Properties("SCHEMA_UPDATED_BY").Value) Then Me.ShemaUpdatedBy = "" & CStr(MyAdomdObject.Properties("SCHEMA_UPDATED_BY").Value)

                        ElseIf TempAdomdPropertyName = "LAST_DATA_UPDATE" Then
                            ' Unlike CREATED_ON, this value goes through its string form and
                            ' Date.Parse, which reads it with the current culture's date format,
                            ' so the text must match that format.
                            If Not IsDBNull(MyAdomdObject.Properties("LAST_DATA_UPDATE").Value) Then Me.LastDataUpdate = Date.Parse("" & CType(MyAdomdObject.Properties("LAST_DATA_UPDATE").Value, String))

                        ElseIf TempAdomdPropertyName = "DATA_UPDATED_BY" Then
                            If Not IsDBNull(MyAdomdObject.Properties("DATA_UPDATED_BY").Value) Then Me.DataUpdatedBy = "" & CStr(MyAdomdObject.Properties("DATA_UPDATED_BY").Value)

                        ElseIf TempAdomdPropertyName = "DESCRIPTION" Then
                            'do nothing - is covered in adomd object

                        ElseIf TempAdomdPropertyName = "IS_DRILLTHROUGH_ENABLED" Then
                            If Not IsDBNull(MyAdomdObject.Properties("IS_DRILLTHROUGH_ENABLED").Value) Then Me.IsDrillThroughEnabled = CBool(MyAdomdObject.Properties("IS_DRILLTHROUGH_ENABLED").Value)

                        ElseIf TempAdomdPropertyName = "IS_LINKABLE" Then
                            If Not IsDBNull(MyAdomdObject.Properties("IS_LINKABLE").Value) Then Me.IsLinkable = CBool(MyAdomdObject.Properties("IS_LINKABLE").Value)

                        ElseIf TempAdomdPropertyName = "IS_WRITE_ENABLED" Then
                            If Not IsDBNull(MyAdomdObject.Properties("IS_WRITE_ENABLED").Value) Then Me.IsWriteEnabled = CBool(MyAdomdObject.Properties("IS_WRITE_ENABLED").Value)

                        ElseIf TempAdomdPropertyName = "IS_SQL_ENABLED" Then
                            If Not IsDBNull(MyAdomdObject.Properties("IS_SQL_ENABLED").Value) Then Me.IsSqlEnabled = CBool(MyAdomdObject.Properties("IS_SQL_ENABLED").Value)

                        ElseIf TempAdomdPropertyName = "CUBE_CAPTION" Then
                            'do nothing - is covered in adomd object

                        ElseIf TempAdomdPropertyName = "BASE_CUBE_NAME" Then
                            If Not IsDBNull(MyAdomdObject.Properties("BASE_CUBE_NAME").Value) Then
                                ' A Nothing or empty BASE_CUBE_NAME gives ParentCubeName =
                                ' String.Empty; only a non-empty name is kept as the parent cube.
                                If Not MyAdomdObject.Properties("BASE_CUBE_NAME").Value Is Nothing AndAlso MyAdomdObject.Properties("BASE_CUBE_NAME").Value.ToString <> "" Then
                                    Me.ParentCubeName = MyAdomdObject.Properties("BASE_CUBE_NAME").Value.ToString
                                Else
                                    Me.ParentCubeName = String.Empty
                                End If
                            End If

                        ElseIf TempAdomdPropertyName = "CUBE_SOURCE" Then

                            'not supported in prev.versions 
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
        Finally
        End Try
    End Sub

#End Region

#Region "Localization"
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization

    End Sub

    ''' <summary>
    ''' Setting a language picks the CultureInfo stored in mvarCulture; the getter returns only the
    ''' enum, not the culture.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)
            ' Assigning the language already selected does nothing, so mvarCulture is not rebuilt.
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value

                ' On first use mvarCulture ends up as the invariant culture, since
                ' CreateSpecificCulture("") returns the invariant culture and replaces the current
                ' culture assigned just before.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                ' ENGLISH maps to the invariant culture and the other four to their
                ' country-specific cultures. Example: CROATIAN gives "hr-HR". A value not listed
                ' keeps whatever culture mvarCulture already held.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.ENGLISH
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.CROATIAN
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.FRENCH
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.GERMAN
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.SPANISH
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

            End If
        End Set
    End Property

#End Region


End Class
