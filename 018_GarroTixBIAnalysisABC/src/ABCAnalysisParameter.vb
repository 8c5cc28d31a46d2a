' Stores one ABC analysis parameter as an ABCParameter XML element inside the client's document,
' and turns the member, measure and filter selections saved there into an MDX query against an
' OLAP cube. The constructor runs InitialiseDocument, which checks the element, caches references
' to its child nodes and creates any missing children with default values. From then on every
' setter writes straight into those cached nodes and calls the client's SaveDocument. Selections
' are written as XML by the Add methods and read back by the Get methods, which resolve the stored
' unique names against the cube fetched lazily through the client. The three parser-object
' collections are the shared state that MDXCommand, GetWhereClause and the lazily built member
' views all read. MDXCommand records the WHERE and WITH pieces it builds, and SetFilterMembers
' later relies on that stored WHERE text.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.BIAnalysis
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CellSet
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors
Imports GarroTix.Connectors.Common
Imports GarroTix.Connectors.ContextualFiltering
Imports GarroTix.Connectors.ReportContext.Common
Imports GarroTix.Strings
''' <summary>
''' Each instance is bound to one ABCParameter element for its whole life. Reads of names and CDATA
''' values use the XML nodes captured at construction, so the element must stay attached to the
''' client's document. Writes change those nodes in place and are then persisted through
''' ABCAnalysisClient.SaveDocument.
''' </summary>
Public Class ABCAnalysisParameter
    Inherits ABCAnalysisBaseObject

    ''' <summary>
    ''' The owning client supplies ABCDocument, used to create every element this class adds, and
    ''' SaveDocument, called after each change. It also supplies AdomdClient, which the Cube
    ''' property uses to fetch the cube.
    ''' </summary>
    Private mvarABCAnalysisClient As ABCAnalysisClient
    Private mvarABCAnalysisGroup As ABCAnalysisGroup

    ''' <summary>
    ''' Filled lazily by the ABCAnalysisMembers property from MemberParserObjects, and only while it
    ''' is empty. AddMemberMembers therefore clears it so that the next read rebuilds it from the
    ''' new selection.
    ''' </summary>
    Private mvarABCAnalysisMembers As ABCAnalysisMembers
    ''' <summary>
    ''' Holds at most one measure. AddMeasureMembers sets this field to Nothing, so the next read of
    ''' ABCAnalysisMeasure creates a fresh wrapper and picks the first measure of the new selection.
    ''' </summary>
    Private mvarABCAnalysisMeasure As ABCAnalysisMeasure
    ''' <summary>
    ''' Can be filled from two sources: from FilterParserObjects by the ABCAnalysisFilterMembers
    ''' getter, or from a result axis by SetFilterMembers. The getter fills it only while it is
    ''' empty, so whichever source runs first wins until the list is cleared.
    ''' </summary>
    Private mvarABCAnalysisFilterMembers As ABCAnalysisFilterMembers

    ''' <summary>
    ''' These three names are copied from the CDATA sections during initialisation and are used to
    ''' fetch the cube and to name it in the FROM clause. ChangeConnection updates a name and its
    ''' CDATA together, whereas the public setters change only the field.
    ''' </summary>
    Private mvarServerName As String
    Private mvarDatabaseName As String
    Private mvarCubeName As String
    ''' <summary>
    ''' Cached cube, fetched on the first read of Cube and reused until ChangeConnection finds that
    ''' it no longer matches the stored names.
    ''' </summary>
    Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    ''' <summary>
    ''' Set to True only as the last step of a full InitialiseDocument pass. It stays False if any
    ''' check fails or anything throws there.
    ''' </summary>
    Private mvarIsValidDocument As Boolean

    ''' <summary>
    ''' The ABCParameter element given to the constructor. Every child element this class creates is
    ''' appended to it.
    ''' </summary>
    Private mvarItemRoot As System.Xml.XmlElement
    ''' <summary>
    ''' Containers for the saved selections. They are emptied and refilled by AddMemberMembers,
    ''' AddMeasureMembers and AddFilterMembers, and read back by the matching Get methods.
    ''' </summary>
    Private mvarItemMembers As System.Xml.XmlElement
    Private mvarItemMeasures As System.Xml.XmlElement
    Private mvarItemFilterMembers As System.Xml.XmlElement
    ''' <summary>
    ''' CDATA sections whose values are copied into mvarName and the three name fields once, during
    ''' initialisation. MaxNodes and MaxMembers, by contrast, read their CDATA again on every
    ''' property access.
    ''' </summary>
    Private mvarItemName As System.Xml.XmlCDataSection
    Private mvarItemServer As System.Xml.XmlCDataSection
    Private mvarItemDatabase As System.Xml.XmlCDataSection
    Private mvarItemCube As System.Xml.XmlCDataSection
    Private mvarItemMaxNodes As System.Xml.XmlCDataSection
    Private mvarItemMaxMembers As System.Xml.XmlCDataSection
    Private mvarItemComments As System.Xml.XmlElement
    ''' <summary>
    ''' The ABCSimulation element carries the simulation type in a "value" attribute and has two
    ''' children, ABCMembers and ABCContributions. Each child holds a CDATA text such as
    ''' "A:5;B:15;C:80;".
    ''' </summary>
    Private mvarItemSimulation As System.Xml.XmlElement
    Private mvarItemSimulationMembers As System.Xml.XmlElement
    Private mvarItemSimulationContributions As System.Xml.XmlElement

    ''' <summary>
    ''' The working selection, kept as parser objects. MDXCommand, GetWhereClause and the lazy
    ''' member and measure views all read these three collections. Only the Add methods keep them in
    ''' step with the XML.
    ''' </summary>
    Private mvarMemberParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
    Private mvarFilterParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
    Private mvarMeasureParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
    ''' <summary>
    ''' Each of these elements holds a single CDATA child and is exposed as a string by the matching
    ''' Item property.
    ''' </summary>
    Private mvarItemBody As System.Xml.XmlElement
    Private mvarItemRootNode As System.Xml.XmlElement
    Private mvarItemParentNode As System.Xml.XmlElement
    Private mvarItemDataNode As System.Xml.XmlElement
    Private mvarItemSummaryNode As System.Xml.XmlElement
    ''' <summary>
    ''' Set only by the MDXCommand getter, which clears all three each time it runs. They therefore
    ''' reflect the most recent query build.
    ''' </summary>
    Private mvarWithClause As String
    Private mvarFilterWithClause As String
    Private mvarWhereClause As String



    ''' <summary>
    ''' The client and the root element must be stored before InitialiseDocument runs, because it
    ''' reads mvarItemRoot and creates any missing nodes through mvarABCAnalysisClient.ABCDocument.
    ''' The selection collections are created first so that the lazy properties never meet a Nothing
    ''' field on a newly built object.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisClient As ABCAnalysisClient, ByVal MyItemRoot As System.Xml.XmlElement)
        MyBase.new()

        mvarABCAnalysisClient = MyABCAnalysisClient

        mvarObjectType = ObjectTypeEnum.ABCAnalysis_Parameter

        mvarABCAnalysisGroup = Nothing

        mvarServerName = String.Empty
        mvarDatabaseName = String.Empty
        mvarCubeName = String.Empty

        mvarWithClause = ""
        mvarFilterWithClause = ""
        mvarWhereClause = ""

        mvarCube = Nothing

        mvarABCAnalysisMembers = New ABCAnalysisMembers(Me)
        mvarABCAnalysisMeasure = New ABCAnalysisMeasure(Me)
        mvarABCAnalysisFilterMembers = New ABCAnalysisFilterMembers(Me)

        mvarMemberParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
        mvarFilterParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
        mvarMeasureParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)

        mvarItemRoot = MyItemRoot

        ' Any failure inside InitialiseDocument is caught there, so construction never throws for
        ' a malformed element. It only leaves IsValidDocument False.
        InitialiseDocument()

    End Sub

#Region "Properites"

    ''' <summary>
    ''' Empty until MDXCommand has been read, and reset on each such read. SetFilterMembers checks
    ''' this text to decide which user-defined filters are kept by member key.
    ''' </summary>
    Public ReadOnly Property WhereClause() As String
        Get
            Return mvarWhereClause
        End Get
    End Property

    ''' <summary>
    ''' Holds the complete WITH block as returned by GetWithMdx, including the leading "WITH|" and
    ''' the "|" line markers. The value is stored before OptimizeMdxCommand turns those markers into
    ''' line breaks.
    ''' </summary>
    Public ReadOnly Property WithClause() As String
        Get
            Return mvarWithClause
        End Get
    End Property


    ''' <summary>
    ''' Only the filter part of the WITH text, which ParserDesigner builds when a filter hierarchy
    ''' needs an aggregated member. It is empty when MDXCommand has not run or no such member was
    ''' needed.
    ''' </summary>
    Public ReadOnly Property FilterWithClause() As String
        Get
            Return mvarFilterWithClause
        End Get
    End Property

    ''' <summary>
    ''' Falls back to 3 whenever the CDATA node is missing, empty, blank or not convertible. For
    ''' example, "7" gives 7 and "abc" gives 3 because CInt throws. The fallback matches the "3"
    ''' that InitialiseDocument writes when it creates the element.
    ''' </summary>
    Public Property MaxNodes() As Integer
        Get

            If mvarItemMaxNodes Is Nothing Then
                Return 3
            End If

            If mvarItemMaxNodes.Value Is Nothing Then
                Return 3
            End If

            If mvarItemMaxNodes.Value.Trim = "" Then
                Return 3
            End If

            Try
                Return CInt(mvarItemMaxNodes.Value)
            Catch ex As Exception
                Return 3
            End Try

        End Get
        Set(ByVal Value As Integer)


            Try

                ' When the MaxNodes CDATA was never captured, this line throws. The empty Catch
                ' then drops the value, so nothing is saved and the getter keeps returning 3.
                mvarItemMaxNodes.Value = Value.ToString
                Me.ABCAnalysisClient.SaveDocument()
            Catch ex As Exception

            End Try


        End Set
    End Property

    ''' <summary>
    ''' Same pattern as MaxNodes, with a default of 500. A missing, blank or non-numeric value reads
    ''' as 500, the same text InitialiseDocument writes for a new MaxMembers element.
    ''' </summary>
    Public Property MaxMembers() As Integer
        Get


            If mvarItemMaxMembers Is Nothing Then
                Return 500
            End If

            If mvarItemMaxMembers.Value Is Nothing Then
                Return 500
            End If

            If mvarItemMaxMembers.Value.Trim = "" Then
                Return 500
            End If

            Try
                Return CInt(mvarItemMaxMembers.Value)
            Catch ex As Exception
                Return 500
            End Try


        End Get
        Set(ByVal Value As Integer)


            Try

                ' As with MaxNodes, any failure here, including a missing CDATA node, is
                ' swallowed, and the stored value stays as it was.
                mvarItemMaxMembers.Value = Value.ToString
                Me.ABCAnalysisClient.SaveDocument()

            Catch ex As Exception

            End Try


        End Set
    End Property


    ''' <summary>
    ''' Returns the live collection, not a copy. Adding to or clearing it changes what MDXCommand
    ''' builds, but nothing is written to the XML until AddMemberMembers is called.
    ''' </summary>
    Public ReadOnly Property MemberParserObjects() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
        Get
            Return mvarMemberParserObjects
        End Get
    End Property

    Public ReadOnly Property FilterParserObjects() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
        Get
            Return mvarFilterParserObjects
        End Get
    End Property

    Public ReadOnly Property MeasureParserObjects() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
        Get
            Return mvarMeasureParserObjects
        End Get
    End Property


    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return mvarIsValidDocument
        End Get
    End Property


    ''' <summary>
    ''' The setter changes only the field. It does not update the Server CDATA or drop the cached
    ''' cube, so the change is neither saved nor seen by an already fetched Cube. ChangeConnection
    ''' does both.
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return mvarServerName
        End Get
        Set(ByVal Value As String)
            mvarServerName = Value
        End Set
    End Property

    Public Property DatabaseName() As String
        Get
            Return mvarDatabaseName
        End Get
        Set(ByVal Value As String)
            mvarDatabaseName = Value
        End Set
    End Property

    Public Property CubeName() As String
        Get
            Return mvarCubeName
        End Get
        Set(ByVal Value As String)

            mvarCubeName = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the cached cube when there is one. Otherwise it asks the client's AdomdClient for
    ''' the cube named by the three name fields and caches whatever comes back.
    ''' </summary>
    Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube


        Get

            If mvarCube Is Nothing = False Then
                Return mvarCube
            End If

            If Not Me.ABCAnalysisClient Is Nothing Then

                Dim exVirtualErrorInfo As VirtualErrorInfoBase = Nothing

                ' The error info returned by the lookup is discarded. When the lookup gives
                ' Nothing, the cache stays empty and the next read of Cube tries again.
                mvarCube = Me.ABCAnalysisClient.AdomdClient.Cube(mvarServerName, mvarDatabaseName, mvarCubeName, exVirtualErrorInfo)
            End If

            If mvarCube Is Nothing = False Then
                Return mvarCube
            End If

            Return Nothing

        End Get


    End Property

    ''' <summary>
    ''' The first entry of ABCAnalysisMembers, after that property's lazy fill. It is Nothing when
    ''' no Member-typed object is selected.
    ''' </summary>
    Public ReadOnly Property ActiveMember() As ABCAnalysisMember
        Get

            If Me.ABCAnalysisMembers Is Nothing Then
                Return Nothing
            End If
            If Me.ABCAnalysisMembers.Count <= 0 Then
                Return Nothing
            End If

            Return Me.ABCAnalysisMembers.Item(0)


        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the member list from MemberParserObjects only when the list is empty and parser
    ''' objects exist. Once filled, the list is returned unchanged until AddMemberMembers clears it.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisMembers() As ABCAnalysisMembers
        Get

            If mvarABCAnalysisMembers Is Nothing Then
                mvarABCAnalysisMembers = New ABCAnalysisMembers(Me)
            End If

            If Me.MemberParserObjects Is Nothing Then
                Return mvarABCAnalysisMembers
            End If
            If Me.MemberParserObjects.Count <= 0 Then
                Return mvarABCAnalysisMembers
            End If

            If mvarABCAnalysisMembers.Count > 0 Then
                Return mvarABCAnalysisMembers
            End If


            For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.MemberParserObjects
                If exParserObject.ServerObject Is Nothing = False Then
                    ' The test compares exact runtime types, so subclasses of Member and every
                    ' other kind of server object, such as measures, are skipped rather than
                    ' converted.
                    If exParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = True Then
                        Dim exABCAnalysisMember As New ABCAnalysisMember(Me)
                        exABCAnalysisMember.Level = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Level
                        exABCAnalysisMember.Name = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Name
                        exABCAnalysisMember.UniqueName = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                        exABCAnalysisMember.Caption = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).MemberCaption
                        mvarABCAnalysisMembers.Add(exABCAnalysisMember)

                    End If
                End If
            Next

            Return mvarABCAnalysisMembers

        End Get


    End Property

    ''' <summary>
    ''' Resolves the measure at most once. When the wrapper already holds a Measure it is returned
    ''' as is. Otherwise the first Measure-typed parser object is taken.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisMeasure() As ABCAnalysisMeasure
        Get

            If mvarABCAnalysisMeasure Is Nothing Then
                mvarABCAnalysisMeasure = New ABCAnalysisMeasure(Me)
            End If

            If mvarABCAnalysisMeasure.Measure Is Nothing = False Then
                Return mvarABCAnalysisMeasure
            End If

            If Me.MeasureParserObjects Is Nothing Then
                Return mvarABCAnalysisMeasure
            End If
            If Me.MeasureParserObjects.Count <= 0 Then
                Return mvarABCAnalysisMeasure
            End If

            For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.MeasureParserObjects
                If exParserObject.ServerObject Is Nothing = False Then
                    If exParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) = True Then
                        ' Only the first matching object is used. Any further measures in
                        ' MeasureParserObjects still reach MDXCommand but never appear in this
                        ' wrapper.
                        If mvarABCAnalysisMeasure.Measure Is Nothing = True Then
                            mvarABCAnalysisMeasure.Measure = exParserObject.ServerObject
                            Return mvarABCAnalysisMeasure
                        End If
                    End If
                End If
            Next

            Return mvarABCAnalysisMeasure

        End Get

    End Property
    ''' <summary>
    ''' Builds filter members the same way ABCAnalysisMembers builds members, but it leaves alone a
    ''' list that SetFilterMembers has already filled.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisFilterMembers() As ABCAnalysisFilterMembers
        Get

            If mvarABCAnalysisFilterMembers Is Nothing Then
                mvarABCAnalysisFilterMembers = New ABCAnalysisFilterMembers(Me)
            End If

            If Me.FilterParserObjects Is Nothing Then
                Return mvarABCAnalysisFilterMembers
            End If
            If Me.FilterParserObjects.Count <= 0 Then
                Return mvarABCAnalysisFilterMembers
            End If
            If mvarABCAnalysisFilterMembers.Count > 0 Then
                Return mvarABCAnalysisFilterMembers
            End If


            For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.FilterParserObjects
                If exParserObject.ServerObject Is Nothing = False Then
                    If exParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = True Then
                        Dim exABCAnalysisFilterMember As New ABCAnalysisFilterMember(Me)
                        exABCAnalysisFilterMember.Level = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Level
                        exABCAnalysisFilterMember.Name = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Name
                        exABCAnalysisFilterMember.UniqueName = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                        exABCAnalysisFilterMember.Caption = DirectCast(exParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).MemberCaption
                        mvarABCAnalysisFilterMembers.Add(exABCAnalysisFilterMember)

                    End If
                End If
            Next

            Return mvarABCAnalysisFilterMembers

        End Get


    End Property

    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            Return mvarABCAnalysisClient
        End Get
    End Property


    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            Return mvarABCAnalysisGroup
        End Get
    End Property

    ''' <summary>
    ''' Reports the runtime type's full name, so a subclass reports its own name rather than this
    ''' class's.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    ''' <summary>
    ''' Finds the first cube dimension whose DimensionType is Measure and stores its unique name
    ''' through the measuresHUn setter. A Nothing cube stores and returns "[Measures]". A cube with
    ''' no measure dimension returns "" and stores nothing.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) As String
        If c Is Nothing Then
            measuresHUn = "[Measures]"
            Return "[Measures]"
        End If

        For Each d As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In c.Dimensions
            If d.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.Measure Then
                measuresHUn = d.UniqueName
                Return d.UniqueName
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' On each read, the getter runs the dimension search again while the stored name is still
    ''' empty. When the search finds nothing or throws, it answers "[Measures]". A successful search
    ''' is kept, so later reads reuse it.
    ''' </summary>
    Private Property measuresHUn() As String
        Get
            Try

                If String.IsNullOrEmpty(mvarMeasuresHUn) = True Then
                    FindMeasureHierarchyUniqueName(Cube)
                End If

                If String.IsNullOrEmpty(mvarMeasuresHUn) = True Then
                    Return "[Measures]"
                End If

            Catch ex As Exception
                Return "[Measures]"
            End Try
            Return mvarMeasuresHUn

        End Get

        Set(ByVal value As String)
            mvarMeasuresHUn = value

        End Set
    End Property

    ''' <summary>
    ''' Starts empty so that the first read of measuresHUn triggers the dimension search.
    ''' </summary>
    Private mvarMeasuresHUn As String = ""

    ''' <summary>
    ''' Builds the full query text on each read. Selected members and measures are cross-joined on
    ''' COLUMNS, filters go to a WHERE clause through ParserDesigner, and calculated-member text is
    ''' gathered into a WITH block. Throughout the build, "|" marks a line break, and
    ''' OptimizeMdxCommand converts those marks at the end.
    ''' </summary>
    Public ReadOnly Property MDXCommand() As String
        Get


            Dim exResult As String = ""
            Dim exWithCommand As String = ""
            Dim exMDXExpressions As String = ""
            Dim exWhereCommand As String = ""
            Dim exMeasures As String = ""

            ' Cleared first so that an early return below leaves no WHERE or WITH text from an
            ' earlier build, which SetFilterMembers might otherwise trust.
            mvarFilterWithClause = ""
            mvarWithClause = ""
            mvarWhereClause = ""

            ' A query needs at least one member object and one measure object. If either
            ' collection is Nothing or empty, the result is "".
            If Me.MemberParserObjects Is Nothing Then
                Return exResult
            End If

            If Me.MeasureParserObjects Is Nothing Then
                Return exResult
            End If


            If Me.MemberParserObjects.Count <= 0 Then
                Return exResult
            End If

            If Me.MeasureParserObjects.Count <= 0 Then
                Return exResult
            End If


            ' Each Member becomes a braced set, and sets are joined with " * |". For example,
            ' members [Product].[A] and [Region].[B] give "{[Product].[A]}| * |{[Region].[B]}|".
            For Each exMemberParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.MemberParserObjects
                If exMemberParserObject.ServerObject Is Nothing = False Then
                    If exMemberParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = True Then
                        If exMDXExpressions.Equals("") = False Then exMDXExpressions &= " * |"
                        exMDXExpressions &= "{" & DirectCast(exMemberParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName & "}|"

                    End If
                End If
            Next

            ' Parser objects that exist but hold no Member-typed server object leave the
            ' expression empty, and the query is abandoned even if measures are selected.
            If exMDXExpressions.Equals(String.Empty) = True Then
                Return exResult
            End If

            For Each exMeasureParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.MeasureParserObjects
                If exMeasureParserObject.ServerObject Is Nothing = False Then
                    If exMeasureParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) = True Then

                        ' Every Measure is cross-joined as one more braced set. After the example
                        ' above, [Measures].[Sales] makes the tail " * |{[Measures].[Sales]}|".
                        exMDXExpressions &= " * |{" & DirectCast(exMeasureParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName & "}|"
                        ' A measure with a non-empty WithMemberExpression adds its definition to
                        ' the WITH text. Definitions are separated by "|".
                        If DirectCast(exMeasureParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).WithMemberExpression.Equals("") = False Then
                            If exWithCommand.Equals("") = False Then
                                exWithCommand &= "|"
                            End If
                            exWithCommand &= DirectCast(exMeasureParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).WithMemberExpression

                            ' For a measure with IncompatibleMeasureWith scope, the related
                            ' expression is put in front of everything collected so far. The
                            ' existing order of the other definitions is kept.
                            If DirectCast(exMeasureParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MeasureScope = MeasureScopeEnum.IncompatibleMeasureWith Then
                                Dim searchWith As String = ""
                                searchWith = DirectCast(exMeasureParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ExtractRelatedWithExpression
                                If searchWith.Equals("") = False Then

                                    exWithCommand = searchWith & "|" & exWithCommand

                                End If
                            End If


                        End If
                    End If
                End If
            Next

            If Right(exMDXExpressions, Len(",|")) = "|" Then
                exMDXExpressions = Left(exMDXExpressions, Len(exMDXExpressions) - Len("|"))
            End If

            exResult = ""
            ' Produces "SELECT|NON EMPTY|(...)|ON COLUMNS|FROM|[cube]|". The query has only a
            ' column axis, and the stored cube name is wrapped in square brackets.
            exResult = "SELECT|NON EMPTY|"
            exResult &= "(" & exMDXExpressions & ")|"
            exResult &= "ON COLUMNS|"
            exResult &= "FROM|[" & mvarCubeName & "]|"

            exWhereCommand = ""

            If Me.FilterParserObjects Is Nothing = False Then
                If Me.FilterParserObjects.Count > 0 Then
                    ' Filters are turned into a WHERE clause only when FilterParserObjects holds
                    ' something. The designer is handed the measures hierarchy name found by
                    ' measuresHUn before WhereClause is called.
                    Dim exParserDesigner As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserDesigner(True, True)

                    exParserDesigner.measuresHUN = measuresHUn

                    exWhereCommand = exParserDesigner.WhereClause(Me.FilterParserObjects, True)
                    If exParserDesigner.ParserFilterMembers Is Nothing = False Then
                        If exParserDesigner.ParserFilterMembers.Count > 0 Then
                            ' When the designer produced filter members, their WITH text is kept
                            ' in mvarFilterWithClause and added to the measure definitions, so
                            ' both go through GetWithMdx together.
                            mvarFilterWithClause = exParserDesigner.GetFilterWithCommand(exParserDesigner.ParserFilterMembers)
                            If mvarFilterWithClause <> "" Then
                                exWithCommand &= mvarFilterWithClause
                            End If
                        End If

                    End If

                    If exWhereCommand <> "" Then
                        ' The WHERE text is stored for SetFilterMembers and appended after the
                        ' FROM clause, only when it is non-empty.
                        mvarWhereClause = exWhereCommand
                        exResult &= exWhereCommand
                    End If
                End If
            End If

            If exWithCommand <> "" Then
                ' GetWithMdx re-reads the raw definitions against the cube and returns either a
                ' "WITH|..." block or "". When it returns "", no WITH block is added.
                exWithCommand = GetWithMdx(exWithCommand)
            End If

            If exWithCommand <> "" Then

                mvarWithClause = exWithCommand

                ' The WITH block goes in front of the SELECT and is separated from it by a line
                ' marker.
                exResult = exWithCommand & "|" & exResult
            End If

            ' Turns the "|" markers into line breaks and strips blank lines and leading spaces, so
            ' the returned text is one clause or expression per line.
            Return OptimizeMdxCommand(exResult)

        End Get

    End Property

    ''' <summary>
    ''' Built once, the first time the cached text is empty. It is not rebuilt here, so a later
    ''' ChangeConnection, MaxNodes or MaxMembers change is not reflected in an already built
    ''' tooltip.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get

            If mvarShortTooltip = "" Then
                Try
                    mvarShortTooltip = "Server : " & mvarServerName & vbCrLf
                    mvarShortTooltip &= "Database : " & mvarDatabaseName & vbCrLf
                    mvarShortTooltip &= "Cube : " & mvarCubeName & vbCrLf
                    mvarShortTooltip &= "Name : " & mvarName & vbCrLf
                    mvarShortTooltip &= "Child members : " & Me.MaxNodes.ToString & vbCrLf
                    mvarShortTooltip &= "Maximum members : " & Me.MaxMembers.ToString
                Catch ex As Exception

                End Try
            End If

            Return mvarShortTooltip

        End Get

    End Property

    ''' <summary>
    ''' Reads only the first attribute of ABCSimulation, and only when it is named "value". Any
    ''' missing, misnamed or blank attribute gives Simulation_ABC.
    ''' </summary>
    Public ReadOnly Property Simulation() As SimulationType
        Get

            If mvarItemSimulation Is Nothing Then
                Return SimulationType.Simulation_ABC
            End If
            If mvarItemSimulation.Attributes.Count <= 0 Then
                Return SimulationType.Simulation_ABC
            End If

            If mvarItemSimulation.Attributes(0).Name <> "value" Then
                Return SimulationType.Simulation_ABC
            End If

            If mvarItemSimulation.Attributes(0).Value Is Nothing Then
                Return SimulationType.Simulation_ABC
            End If
            If mvarItemSimulation.Attributes(0).Value.Trim = "" Then
                Return SimulationType.Simulation_ABC
            End If

            Dim _SimulationValue As String = mvarItemSimulation.Attributes(0).Value
            ' Each simulation has several names, so ToString may give any of them: every name is read.
            Dim _Simulation As SimulationType
            ' TryParse accepts a declared name or a number, and IsDefined then rejects any number
            ' that is not a declared value. When the text is rejected, it falls through to the
            ' ToString comparisons below, and then to the ABC default.
            If [Enum].TryParse(_SimulationValue, _Simulation) AndAlso [Enum].IsDefined(GetType(SimulationType), _Simulation) Then Return _Simulation

            If _SimulationValue = SimulationType.Simulation_ABC.ToString Then
                Return SimulationType.Simulation_ABC
            End If
            If _SimulationValue = SimulationType.Simulation_ABCD.ToString Then
                Return SimulationType.Simulation_ABCD
            End If
            If _SimulationValue = SimulationType.Simulation_ABCDE.ToString Then
                Return SimulationType.Simulation_ABCDE
            End If
            If _SimulationValue = SimulationType.Simulation_ABCDEF.ToString Then
                Return SimulationType.Simulation_ABCDEF
            End If

            Return SimulationType.Simulation_ABC
        End Get

    End Property


    ''' <summary>
    ''' Returns the raw segment text from the ABCMembers child of ABCSimulation, for example
    ''' "A:5;B:15;C:80;". When the node or its first child is missing, the exception is caught and
    ''' "" is returned.
    ''' </summary>
    Public ReadOnly Property SimulationMembersXML() As String
        Get

            Dim exResult As String = String.Empty

            Try
                Return mvarItemSimulationMembers.ChildNodes(0).Value
            Catch ex As Exception
                Return exResult
            End Try

            Return exResult
        End Get
    End Property

    ''' <summary>
    ''' Returns the contribution text from ABCContributions, such as the default "A:30;B:50;C:20;".
    ''' As with SimulationMembersXML, a missing node gives "".
    ''' </summary>
    Public ReadOnly Property SimulationContributionsXML() As String
        Get

            Dim exResult As String = String.Empty

            Try
                Return mvarItemSimulationContributions.ChildNodes(0).Value
            Catch ex As Exception
                Return exResult
            End Try

            Return exResult
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Checks the root element, caches each known child node, then creates and saves every child
    ''' that is missing. IsValidDocument becomes True only when no check fails and nothing throws
    ''' along the way. Any early Exit Sub leaves the nodes created so far in place but marks the
    ''' document invalid.
    ''' </summary>
    Private Sub InitialiseDocument()


        Try
            mvarIsValidDocument = False

            If mvarItemRoot Is Nothing Then
                Exit Sub
            End If

            ' The root must be named exactly "ABCParameter" and have at least one child. Otherwise
            ' nothing is cached and nothing is created.
            If Not mvarItemRoot.Name = "ABCParameter" Then
                Exit Sub
            End If

            If mvarItemRoot.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            mvarName = String.Empty
            mvarServerName = String.Empty
            mvarDatabaseName = String.Empty
            mvarCubeName = String.Empty


            ' Every child node is cast to XmlElement. A comment or text node among the children
            ' throws, the Catch at the bottom ends initialisation, and the document is left
            ' invalid. When names repeat, the last element with that name wins.
            For Each ex As System.Xml.XmlElement In mvarItemRoot.ChildNodes
                Select Case ex.Name
                    Case "DisplayName"
                        ' Each single-value element must hold a first child. The first child is
                        ' cast directly to a CDATA section, so an empty element, or one holding
                        ' plain text, ends initialisation and leaves the document invalid.
                        If ex.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If ex.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        mvarItemName = DirectCast(ex.ChildNodes(0), System.Xml.XmlCDataSection)

                    Case "Server"
                        If ex.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If ex.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        mvarItemServer = DirectCast(ex.ChildNodes(0), System.Xml.XmlCDataSection)

                    Case "Database"
                        If ex.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If ex.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        mvarItemDatabase = DirectCast(ex.ChildNodes(0), System.Xml.XmlCDataSection)


                    Case "Cube"
                        If ex.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If ex.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If

                        mvarItemCube = DirectCast(ex.ChildNodes(0), System.Xml.XmlCDataSection)


                    ' Container elements are taken as they are, even when empty, because their
                    ' content is read later by GetMemberMembers, GetMeasureMembers and
                    ' GetFilterMembers.
                    Case "ABCMembers"
                        mvarItemMembers = ex

                    Case "ABCMeasures"
                        mvarItemMeasures = ex

                    Case "ABCFilterMembers"
                        mvarItemFilterMembers = ex

                    Case "MaxNodes"
                        If ex.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If ex.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        mvarItemMaxNodes = DirectCast(ex.ChildNodes(0), System.Xml.XmlCDataSection)

                    Case "MaxMembers"
                        If ex.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If ex.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        mvarItemMaxMembers = DirectCast(ex.ChildNodes(0), System.Xml.XmlCDataSection)

                    Case "Comments"
                        mvarItemComments = ex

                    Case "ABCSimulation"
                        mvarItemSimulation = ex

                        'New XML
                    Case "Body"
                        mvarItemBody = ex

                    Case "RootNode"
                        mvarItemRootNode = ex

                    Case "ParentNode"
                        mvarItemParentNode = ex

                    Case "DataNode"
                        mvarItemDataNode = ex

                    Case "SummaryNode"
                        mvarItemSummaryNode = ex


                End Select

            Next

            ' Name, server, database and cube are required. Unlike the other children, they are
            ' never created when missing, so a parameter without them stays invalid.
            If mvarItemName Is Nothing Then
                Exit Sub
            End If
            If mvarItemServer Is Nothing Then
                Exit Sub
            End If
            If mvarItemDatabase Is Nothing Then
                Exit Sub
            End If


            If mvarItemCube Is Nothing Then
                Exit Sub
            End If

            mvarName = mvarItemName.Value
            mvarServerName = mvarItemServer.Value
            mvarDatabaseName = mvarItemDatabase.Value
            mvarCubeName = mvarItemCube.Value


            ' An empty value for any of the four names also leaves the document invalid. The
            ' values have already been copied into the fields by this point.
            If mvarName.Equals(String.Empty) = True Then
                Exit Sub
            End If
            If mvarServerName.Equals(String.Empty) = True Then
                Exit Sub
            End If
            If mvarDatabaseName.Equals(String.Empty) = True Then
                Exit Sub
            End If
            If mvarCubeName.Equals(String.Empty) = True Then
                Exit Sub
            End If

            ' From here on, each missing child is appended and saved in its own step. An element
            ' needing several defaults therefore causes several SaveDocument calls during
            ' construction.
            If mvarItemMembers Is Nothing Then
                mvarItemMembers = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCMembers")
                mvarItemRoot.AppendChild(mvarItemMembers)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemMeasures Is Nothing Then
                mvarItemMeasures = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCMeasures")
                mvarItemRoot.AppendChild(mvarItemMeasures)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemFilterMembers Is Nothing Then
                mvarItemFilterMembers = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCFilterMembers")
                mvarItemRoot.AppendChild(mvarItemFilterMembers)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            ' The default CDATA texts "3" and "500" match the fallback values of the MaxNodes and
            ' MaxMembers getters, so a new element reads the same before and after creation.
            If mvarItemMaxNodes Is Nothing Then
                Dim exElement As System.Xml.XmlElement = mvarABCAnalysisClient.ABCDocument.CreateElement("MaxNodes")
                mvarItemRoot.AppendChild(exElement)
                mvarItemMaxNodes = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("3")
                exElement.AppendChild(mvarItemMaxNodes)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemMaxMembers Is Nothing Then
                Dim exElement As System.Xml.XmlElement = mvarABCAnalysisClient.ABCDocument.CreateElement("MaxMembers")
                mvarItemRoot.AppendChild(exElement)
                mvarItemMaxMembers = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("500")
                exElement.AppendChild(mvarItemMaxMembers)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            ' Comments and the four node elements are created with an empty CDATA child, because
            ' the Item getters and setters expect a CDATA section as the first child.
            If mvarItemComments Is Nothing Then
                mvarItemComments = mvarABCAnalysisClient.ABCDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("")
                mvarItemComments.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            'New XML
            If mvarItemBody Is Nothing Then
                mvarItemBody = mvarABCAnalysisClient.ABCDocument.CreateElement("Body")
                mvarItemRoot.AppendChild(mvarItemBody)
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("")
                mvarItemBody.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemRootNode Is Nothing Then
                mvarItemRootNode = mvarABCAnalysisClient.ABCDocument.CreateElement("RootNode")
                mvarItemRoot.AppendChild(mvarItemRootNode)
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("")
                mvarItemRootNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            End If


            If mvarItemParentNode Is Nothing Then
                mvarItemParentNode = mvarABCAnalysisClient.ABCDocument.CreateElement("ParentNode")
                mvarItemRoot.AppendChild(mvarItemParentNode)
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("")
                mvarItemParentNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemDataNode Is Nothing Then
                mvarItemDataNode = mvarABCAnalysisClient.ABCDocument.CreateElement("DataNode")
                mvarItemRoot.AppendChild(mvarItemDataNode)
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("")
                mvarItemDataNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemSummaryNode Is Nothing Then
                mvarItemSummaryNode = mvarABCAnalysisClient.ABCDocument.CreateElement("SummaryNode")
                mvarItemRoot.AppendChild(mvarItemSummaryNode)
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("")
                mvarItemSummaryNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            End If


            ' A new ABCSimulation gets the ABC type, three segments holding 5, 15 and 80 of the
            ' members and contributions of 30, 50 and 20. Both children are attached before the
            ' single save.
            If mvarItemSimulation Is Nothing Then
                mvarItemSimulation = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCSimulation")
                mvarItemSimulation.SetAttribute("value", DeclaredName(SimulationType.Simulation_ABC))
                mvarItemRoot.AppendChild(mvarItemSimulation)


                mvarItemSimulationMembers = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCMembers")
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("A:5;B:15;C:80;")
                mvarItemSimulationMembers.AppendChild(exCDataSection)

                mvarItemSimulationContributions = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCContributions")
                exCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("A:30;B:50;C:20;")
                mvarItemSimulationContributions.AppendChild(exCDataSection)


                mvarItemSimulation.AppendChild(mvarItemSimulationMembers)
                mvarItemSimulation.AppendChild(mvarItemSimulationContributions)

                Me.ABCAnalysisClient.SaveDocument()
            Else
                ' An existing ABCSimulation lends its children by name. A non-element child throws
                ' here as well, which leaves the document invalid.
                If mvarItemSimulation.ChildNodes.Count > 0 Then

                    For Each exChildElement As System.Xml.XmlElement In mvarItemSimulation.ChildNodes
                        Select Case exChildElement.Name
                            Case "ABCMembers"
                                mvarItemSimulationMembers = exChildElement
                            Case "ABCContributions"
                                mvarItemSimulationContributions = exChildElement
                        End Select
                    Next

                End If
            End If

            ' Either simulation child may be missing on its own. In that case only that child is
            ' added, with the same default text used for a new element.
            If mvarItemSimulationMembers Is Nothing Then
                mvarItemSimulationMembers = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCMembers")
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("A:5;B:15;C:80;")
                mvarItemSimulationMembers.AppendChild(exCDataSection)
                mvarItemSimulation.AppendChild(mvarItemSimulationMembers)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemSimulationContributions Is Nothing Then
                mvarItemSimulationContributions = mvarABCAnalysisClient.ABCDocument.CreateElement("ABCContributions")
                Dim exCDataSection As System.Xml.XmlCDataSection = mvarABCAnalysisClient.ABCDocument.CreateCDataSection("A:30;B:50;C:20;")
                mvarItemSimulationContributions.AppendChild(exCDataSection)


                mvarItemSimulation.AppendChild(mvarItemSimulationContributions)

                Me.ABCAnalysisClient.SaveDocument()
            End If

            ' Reached only after every check has passed and every missing part has been added.
            mvarIsValidDocument = True

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Turns one saved ABCMember element back into a parser object by resolving its level and
    ''' member against the cube. Any missing, blank or unresolvable part gives Nothing, and the
    ''' caller simply skips that entry.
    ''' </summary>
    Private Function GetMemberMember(ByVal MyElement As System.Xml.XmlElement) As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject

        If MyElement.Name.Equals("ABCMember") = False Then
            Return Nothing
        End If

        If MyElement.Attributes.Count <= 0 Then
            Return Nothing
        End If

        Dim exType As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum
        Dim exDimensionUniqueName As String
        Dim exHeirarchyUniqueName As String
        Dim exLevelUniqueName As String
        Dim exLevelDepth As Integer
        Dim exUniqueName As String


        ' The value -1 marks "no recognised type". It stays -1 when the attribute is missing,
        ' blank or carries any text other than the two accepted names.
        exType = -1

        exDimensionUniqueName = String.Empty
        exHeirarchyUniqueName = String.Empty
        exLevelUniqueName = String.Empty
        exLevelDepth = 0
        exUniqueName = String.Empty

        For Each exAttribute As System.Xml.XmlAttribute In MyElement.Attributes
            Select Case exAttribute.Name
                Case "type"
                    If exAttribute.Value Is Nothing Then
                        exType = -1
                    ElseIf exAttribute.Value.Trim = "" Then
                        exType = -1
                    Else
                        ' The comparison is exact and case-sensitive, so "member" is not
                        ' recognised and the element is rejected.
                        Select Case exAttribute.Value
                            Case "Member"
                                exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Member
                            Case "ChildMember"
                                exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.ChildMember
                        End Select
                    End If
                Case "DimensionUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exDimensionUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exDimensionUniqueName = ""
                    Else
                        exDimensionUniqueName = exAttribute.Value
                    End If
                Case "HeirarchyUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exHeirarchyUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exHeirarchyUniqueName = ""
                    Else
                        exHeirarchyUniqueName = exAttribute.Value
                    End If
                Case "LevelUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exLevelUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exLevelUniqueName = ""
                    Else
                        exLevelUniqueName = exAttribute.Value
                    End If
                Case "LevelDepth"
                    If exAttribute.Value Is Nothing Then
                        exLevelDepth = 0
                    ElseIf exAttribute.Value.Trim = "" Then
                        exLevelDepth = 0
                    Else
                        ' A non-numeric depth is ignored, and the depth keeps its initial value of
                        ' 0.
                        If IsNumeric(exAttribute.Value) = True Then
                            exLevelDepth = CInt(exAttribute.Value)
                        End If
                    End If
                Case "UniqueName"
                    If exAttribute.Value Is Nothing Then
                        exUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exUniqueName = ""
                    Else
                        exUniqueName = exAttribute.Value
                    End If
            End Select
        Next

        ' The type and the unique name are both required. Without them there is nothing to look
        ' up.
        If exType = -1 Then
            Return Nothing
        End If


        If exUniqueName = "" Then
            Return Nothing
        End If

        ' Only the Member type goes on to a cube lookup. Every other type, ChildMember included,
        ' ends at the final Return Nothing.
        If exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Member Then
            If exLevelUniqueName = "" Then
                Return Nothing
            End If
            Dim m_Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            ' Me.Cube is dereferenced without a check, so callers must make sure the cube is
            ' available first, as GetMemberMembers does before calling this function.
            m_Level = Me.Cube.LevelFromUniqueName(exLevelUniqueName)
            If m_Level Is Nothing Then
                Return Nothing
            End If

            Dim m_Member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            m_Member = m_Level.MemberFromUniqueName(exUniqueName, True, Nothing)
            If m_Member Is Nothing Then
                Return Nothing
            End If

            Dim exParserObject As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(m_Member)
            ' Even a resolved member is returned only when the new parser object reports itself
            ' valid.
            If exParserObject.IsValidObject = True Then
                Return exParserObject
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Follows exactly the same rules as GetMemberMember, but accepts only elements named
    ''' ABCFilterMember. It is used by GetFilterMembers.
    ''' </summary>
    Private Function GetFilterMember(ByVal MyElement As System.Xml.XmlElement) As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject

        If MyElement.Name.Equals("ABCFilterMember") = False Then
            Return Nothing
        End If

        If MyElement.Attributes.Count <= 0 Then
            Return Nothing
        End If

        Dim exType As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum
        Dim exDimensionUniqueName As String
        Dim exHeirarchyUniqueName As String
        Dim exLevelUniqueName As String
        Dim exLevelDepth As Integer
        Dim exUniqueName As String


        exType = -1

        exDimensionUniqueName = String.Empty
        exHeirarchyUniqueName = String.Empty
        exLevelUniqueName = String.Empty
        exLevelDepth = 0
        exUniqueName = String.Empty

        For Each exAttribute As System.Xml.XmlAttribute In MyElement.Attributes
            Select Case exAttribute.Name
                Case "type"
                    If exAttribute.Value Is Nothing Then
                        exType = -1
                    ElseIf exAttribute.Value.Trim = "" Then
                        exType = -1
                    Else
                        Select Case exAttribute.Value
                            Case "Member"
                                exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Member
                            Case "ChildMember"
                                exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.ChildMember
                        End Select
                    End If
                Case "DimensionUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exDimensionUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exDimensionUniqueName = ""
                    Else
                        exDimensionUniqueName = exAttribute.Value
                    End If
                Case "HeirarchyUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exHeirarchyUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exHeirarchyUniqueName = ""
                    Else
                        exHeirarchyUniqueName = exAttribute.Value
                    End If
                Case "LevelUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exLevelUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exLevelUniqueName = ""
                    Else
                        exLevelUniqueName = exAttribute.Value
                    End If
                Case "LevelDepth"
                    If exAttribute.Value Is Nothing Then
                        exLevelDepth = 0
                    ElseIf exAttribute.Value.Trim = "" Then
                        exLevelDepth = 0
                    Else
                        If IsNumeric(exAttribute.Value) = True Then
                            exLevelDepth = CInt(exAttribute.Value)
                        End If
                    End If
                Case "UniqueName"
                    If exAttribute.Value Is Nothing Then
                        exUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exUniqueName = ""
                    Else
                        exUniqueName = exAttribute.Value
                    End If
            End Select


        Next

        If exType = -1 Then
            Return Nothing
        End If


        If exUniqueName = "" Then
            Return Nothing
        End If

        If exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Member Then
            If exLevelUniqueName = "" Then
                Return Nothing
            End If
            Dim m_Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            m_Level = Me.Cube.LevelFromUniqueName(exLevelUniqueName)
            If m_Level Is Nothing Then
                Return Nothing
            End If

            Dim m_Member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
            m_Member = m_Level.MemberFromUniqueName(exUniqueName, True, Nothing)
            If m_Member Is Nothing Then
                Return Nothing
            End If

            Dim exParserObject As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(m_Member)
            If exParserObject.IsValidObject = True Then
                Return exParserObject
            End If
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Resolves a saved ABCMeasure element. Only the type text "Measure" is accepted, and the
    ''' measure is found through the level named in LevelUniqueName.
    ''' </summary>
    Private Function GetMeasure(ByVal MyElement As System.Xml.XmlElement) As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject

        If MyElement.Name.Equals("ABCMeasure") = False Then
            Return Nothing
        End If

        If MyElement.Attributes.Count <= 0 Then
            Return Nothing
        End If

        Dim exType As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum
        Dim exDimensionUniqueName As String
        Dim exHeirarchyUniqueName As String
        Dim exLevelUniqueName As String
        Dim exLevelDepth As Integer
        Dim exUniqueName As String
        Dim exMeasuregroupUniqueName As String


        exType = -1

        exDimensionUniqueName = String.Empty
        exHeirarchyUniqueName = String.Empty
        exLevelUniqueName = String.Empty
        exLevelDepth = 0
        exUniqueName = String.Empty
        ' This default group name acts as a marker. While the MeasureGroup attribute is missing or
        ' blank, the plain unique-name lookup is used.
        exMeasuregroupUniqueName = "[Measures].[MeasuresLevel].[Default Group]"


        For Each exAttribute As System.Xml.XmlAttribute In MyElement.Attributes
            Select Case exAttribute.Name
                Case "type"
                    If exAttribute.Value Is Nothing Then
                        exType = -1
                    ElseIf exAttribute.Value.Trim = "" Then
                        exType = -1
                    Else
                        Select Case exAttribute.Value
                            Case "Measure"
                                exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Measure
                        End Select
                    End If
                Case "DimensionUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exDimensionUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exDimensionUniqueName = ""
                    Else
                        exDimensionUniqueName = exAttribute.Value
                    End If
                Case "HeirarchyUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exHeirarchyUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exHeirarchyUniqueName = ""
                    Else
                        exHeirarchyUniqueName = exAttribute.Value
                    End If
                Case "LevelUniqueName"
                    If exAttribute.Value Is Nothing Then
                        exLevelUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exLevelUniqueName = ""
                    Else
                        exLevelUniqueName = exAttribute.Value
                    End If
                Case "LevelDepth"
                    If exAttribute.Value Is Nothing Then
                        exLevelDepth = 0
                    ElseIf exAttribute.Value.Trim = "" Then
                        exLevelDepth = 0
                    Else
                        If IsNumeric(exAttribute.Value) = True Then
                            exLevelDepth = CInt(exAttribute.Value)
                        End If
                    End If
                Case "UniqueName"
                    If exAttribute.Value Is Nothing Then
                        exUniqueName = ""
                    ElseIf exAttribute.Value.Trim = "" Then
                        exUniqueName = ""
                    Else
                        exUniqueName = exAttribute.Value
                    End If
                Case "MeasureGroup"
                    If exAttribute.Value Is Nothing Then
                        exMeasuregroupUniqueName = "[Measures].[MeasuresLevel].[Default Group]"
                    ElseIf exAttribute.Value.Trim = "" Then
                        exMeasuregroupUniqueName = "[Measures].[MeasuresLevel].[Default Group]"
                    Else
                        exMeasuregroupUniqueName = exAttribute.Value
                    End If

            End Select
        Next

        If exType = -1 Then
            Return Nothing
        End If


        If exUniqueName = "" Then
            Return Nothing
        End If

        If exType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Measure Then
            If exLevelUniqueName = "" Then
                Return Nothing
            End If
            Dim m_Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            m_Level = Me.Cube.LevelFromUniqueName(exLevelUniqueName)
            If m_Level Is Nothing Then
                Return Nothing
            End If

            Dim m_Measure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing


            ' A named measure group selects the lookup within that group. AddMeasureMembers never
            ' writes a MeasureGroup attribute, so measures saved by this class take the
            ' MeasureFromUniqueName branch.
            If exMeasuregroupUniqueName <> "[Measures].[MeasuresLevel].[Default Group]" Then

                m_Measure = m_Level.MeasureFromMeasureGroupUniqueName(exUniqueName, exMeasuregroupUniqueName)
            Else

                m_Measure = m_Level.MeasureFromUniqueName(exUniqueName)
            End If

            If m_Measure Is Nothing Then
                Return Nothing
            End If

            Dim exParserObject As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(m_Measure)

            If exParserObject.IsValidObject = True Then
                Return exParserObject
            End If
        End If
        Return Nothing

    End Function


    ''' <summary>
    ''' Turns "|" markers into line breaks, turns tabs into three spaces, then collapses blank lines
    ''' and strips leading spaces. For example, "SELECT|| NON EMPTY|" becomes "SELECT", then a line
    ''' break, then "NON EMPTY".
    ''' </summary>
    Private Function OptimizeMdxCommand(ByVal MyInputString As String) As String

        Dim exResult As String = String.Empty

        Try
            exResult = MyInputString

            If exResult.Length > 0 Then

                exResult = Replace(exResult, "|", vbCrLf)
                exResult = Replace(exResult, vbTab, "   ")
                exResult = exResult.Trim

                ' A single Replace pass can leave new doubled breaks behind where three or more
                ' were adjacent. The loop therefore repeats until no doubled break is left.
                While 1

                    Dim exIndex As Integer = InStr(1, exResult, (vbCrLf & vbCrLf), CompareMethod.Text)

                    If exIndex > 0 Then
                        exResult = Replace(exResult, (vbCrLf & vbCrLf), vbCrLf)
                        exResult = exResult.Trim
                    Else
                        Exit While
                    End If

                End While


                ' Removes spaces at the start of every line, one space per pass, until no line
                ' starts with a space. Indentation is lost, including indentation inside
                ' calculated-member text.
                While 1

                    Dim exIndex As Integer = InStr(1, exResult, (vbCrLf & " "), CompareMethod.Text)

                    If exIndex > 0 Then
                        exResult = Replace(exResult, (vbCrLf & " "), vbCrLf)
                        exResult = exResult.Trim
                    Else
                        Exit While
                    End If

                End While

                If Left(exResult, vbCrLf.Length) = vbCrLf Then
                    exResult = Mid(exResult, vbCrLf.Length + 1)
                End If

                If Right(exResult, vbCrLf.Length) = vbCrLf Then
                    exResult = Mid(exResult, 1, exResult.Length - vbCrLf.Length)
                End If

            End If

        Catch ex As Exception

        Finally
            ' The value is returned from the Finally block, so an exception midway returns
            ' whatever had been cleaned up to that point rather than throwing. Empty input returns
            ' "".
            OptimizeMdxCommand = exResult
        End Try

    End Function

    ''' <summary>
    ''' Hands the raw WITH definitions and the cube to CommonRoutines.ExtractWithMembers, then
    ''' rebuilds the block from the Expression of each extracted member. When nothing is extracted
    ''' the result is "", and if the routine throws, the input text is returned unchanged.
    ''' </summary>
    Protected Function GetWithMdx(ByVal MyWithMdx As String) As String

        Dim cpStrings As New GarroTix.Strings.CPStrings()

        Dim exResult As String = ""

        Try


            If MyWithMdx = "" Then
                Exit Try
            End If

            Dim exQueryWithMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
            exQueryWithMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers

            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.ExtractWithMembers(Me.Cube, exQueryWithMembers, MyWithMdx)

            If exQueryWithMembers Is Nothing = True Then
                Exit Try
            End If

            If exQueryWithMembers.Count <= 0 Then
                Exit Try
            End If

            exResult = ""

            Dim exQueryWithMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
            For Each exQueryWithMember In exQueryWithMembers
                ' Each expression is prefixed with a space and followed by a line marker. Two
                ' members give "WITH| expr1| expr2||", and OptimizeMdxCommand later removes the
                ' leading spaces and the doubled break.
                exResult &= " " & exQueryWithMember.Expression & "|"
            Next

            If exResult <> "" Then
                exResult = "WITH|" & exResult & "|"
            End If


        Catch ex As Exception
            exResult = MyWithMdx
        End Try


        Return exResult


    End Function


    ''' <summary>
    ''' Rebuilds the filter member list from the members of a query result axis. A member counts as
    ''' user-defined when it differs from its hierarchy's default member, and only user-defined
    ''' members end up in the list. The WHERE test at the end depends on MDXCommand having been read
    ''' beforehand.
    ''' </summary>
    Friend Sub SetFilterMembers(ByRef MyFilterAxis As Microsoft.AnalysisServices.AdomdClient.Axis)
        Dim exMemberHeirarchyUniqueName As String = ""

        If MyFilterAxis Is Nothing = True Then
            Exit Sub
        End If


        Dim exQueryTableFilters As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableFilters

        ' The server type chooses the path. Any server type other than the two listed adds no
        ' filters, so the list below is left as it was.
        Select Case Me.Cube.ServerType
            Case OlapServerType.MSOLAPServer_2000

                Try

                    For Each exPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyFilterAxis.Positions
                        For Each exMember As Microsoft.AnalysisServices.AdomdClient.Member In exPosition.Members

                            Dim exLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                            ' The ADOMD member's LevelName is looked up as a level unique name.
                            ' Members whose level is not found in the cube are skipped.
                            exLevel = Me.Cube.LevelFromUniqueName(exMember.LevelName)

                            If exLevel Is Nothing = False Then

                                Dim exQueryTableFilter As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableFilter(exMember.UniqueName, exMember.Caption, exLevel)

                                exMemberHeirarchyUniqueName = ""
                                ' A member is marked user-defined only when its hierarchy has a
                                ' non-empty default member and the two unique names differ.
                                exMemberHeirarchyUniqueName = exLevel.Heirarchy.DefaultMember
                                If exMemberHeirarchyUniqueName <> "" Then
                                    If exMember.UniqueName.Equals(exMemberHeirarchyUniqueName) = False Then
                                        exQueryTableFilter.IsUserDefined = True
                                    End If
                                End If

                                ' On this path every filter is added with Add. The user-defined
                                ' flag alone decides, further down, which filters enter the list.
                                exQueryTableFilters.Add(exQueryTableFilter, True)

                            End If

                        Next
                    Next

                Catch ex As Exception

                End Try

            Case OlapServerType.MSOLAPServer_2005

                Try

                    For Each exPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyFilterAxis.Positions
                        For Each exMember As Microsoft.AnalysisServices.AdomdClient.Member In exPosition.Members

                            Dim exLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                            exLevel = Me.Cube.LevelFromUniqueName(exMember.LevelName)

                            If exLevel Is Nothing = False Then

                                Dim exQueryTableFilter As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableFilter(exMember.UniqueName, exMember.Caption, exLevel)

                                exMemberHeirarchyUniqueName = ""
                                exMemberHeirarchyUniqueName = exLevel.Heirarchy.DefaultMember
                                If exMemberHeirarchyUniqueName <> "" Then
                                    If exMember.UniqueName.Equals(exMemberHeirarchyUniqueName) = False Then
                                        exQueryTableFilter.IsUserDefined = True
                                        ' On this path a user-defined member also needs a member
                                        ' key. The query connection is opened when it is Closed or
                                        ' Broken so that all member properties can be fetched.
                                        Try
                                            If Me.Cube.QueryConnection Is Nothing = False Then
                                                If Me.Cube.QueryConnection.State = ConnectionState.Closed Or Me.Cube.QueryConnection.State = ConnectionState.Broken Then
                                                    Me.Cube.QueryConnection.Open()
                                                End If
                                            End If
                                            exMember.FetchAllProperties()

                                            If exMember.Properties.Count > 0 Then

                                                For Each exProperty As Microsoft.AnalysisServices.AdomdClient.Property In exMember.Properties

                                                    ' Only the first MEMBER_KEY property is inspected.
                                                    ' Its value is used only when it is a non-empty
                                                    ' string, so a numeric key leaves MemberKey unset.
                                                    If exProperty.Name.Equals("MEMBER_KEY") Then
                                                        If Not exProperty.Value Is Nothing Then
                                                            If Not IsDBNull(exProperty.Value) = True Then
                                                                If exProperty.Value.GetType Is GetType(System.String) = True Then

                                                                    If CStr(exProperty.Value) <> "" Then
                                                                        exQueryTableFilter.MemberKey = CStr(exProperty.Value)
                                                                    End If
                                                                End If

                                                            End If
                                                        End If
                                                        Exit For
                                                    End If

                                                Next
                                            End If

                                            ' The connection is closed whenever it exists, whether
                                            ' this code opened it or not, both after success and
                                            ' in the failure path below.
                                            If Me.Cube.QueryConnection Is Nothing = False Then
                                                Me.Cube.QueryConnection.Close()
                                            End If

                                        Catch ex As Exception

                                            ' When the key fetch fails, the caption serves as the
                                            ' member key, but only while a WITH clause from the
                                            ' last MDXCommand exists.
                                            If WithClause <> "" Then exQueryTableFilter.MemberKey = exMember.Caption
                                            Try
                                                If Me.Cube.QueryConnection Is Nothing = False Then
                                                    Me.Cube.QueryConnection.Close()
                                                End If
                                            Finally

                                            End Try
                                        End Try
                                    End If
                                End If


                                ' A user-defined filter whose unique name appears in the stored
                                ' WHERE text is added by member key. Every other filter is demoted
                                ' to not user-defined and added normally, which keeps it out of
                                ' the list built below.
                                If exQueryTableFilter.IsUserDefined = True AndAlso Me.WhereClause.Contains(exQueryTableFilter.UniqueName) = True Then
                                    exQueryTableFilters.AddbyMemberKey(exQueryTableFilter)
                                Else
                                    exQueryTableFilter.IsUserDefined = False
                                    exQueryTableFilters.Add(exQueryTableFilter, True)
                                End If

                            End If

                        Next
                    Next

                Catch ex As Exception

                End Try

        End Select

        ' The existing list is replaced only when at least one filter was collected. An empty
        ' axis, or one whose levels were not found, leaves the previous filter members untouched.
        If exQueryTableFilters Is Nothing = False Then
            If exQueryTableFilters.Count > 0 Then
                If mvarABCAnalysisFilterMembers Is Nothing = True Then mvarABCAnalysisFilterMembers = New ABCAnalysisFilterMembers(Me)
                mvarABCAnalysisFilterMembers.Clear()
                For Each exFilter As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableFilter In exQueryTableFilters
                    If exFilter.IsUserDefined = True Then
                        Dim exABCAnalysisFilterMember As New ABCAnalysisFilterMember(Me)
                        exABCAnalysisFilterMember.Level = exFilter.Level
                        ' Name is filled from the caption here, while the parser-object path in
                        ' ABCAnalysisFilterMembers uses the server member's Name.
                        exABCAnalysisFilterMember.Name = exFilter.Caption
                        exABCAnalysisFilterMember.UniqueName = exFilter.UniqueName
                        exABCAnalysisFilterMember.Caption = exFilter.Caption
                        mvarABCAnalysisFilterMembers.Add(exABCAnalysisFilterMember)

                    End If
                Next

            End If

        End If


    End Sub

#Region "XML"

    ''' <summary>
    ''' Replaces the saved member selection with clones of the given parser objects, in memory and
    ''' in the XML. Passing Nothing or an empty collection clears the selection and saves the empty
    ''' container.
    ''' </summary>
    Friend Sub AddMemberMembers(ByRef MyParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects)

        If Me.ABCAnalysisClient.ABCDocument Is Nothing = True Then
            Exit Sub
        End If

        If mvarItemMembers Is Nothing Then
            Exit Sub
        End If

        ' XmlElement.RemoveAll also removes the element's attributes. The save right after it
        ' means the cleared state is persisted even when the method exits early below.
        If mvarItemMembers.ChildNodes.Count > 0 Then
            mvarItemMembers.RemoveAll()
        End If
        Me.ABCAnalysisClient.SaveDocument()

        If mvarMemberParserObjects Is Nothing = False Then
            mvarMemberParserObjects.Clear()
        End If

        ' Clearing the member view makes the ABCAnalysisMembers getter rebuild it from the new
        ' parser objects on its next read.
        If mvarABCAnalysisMembers Is Nothing = False Then
            mvarABCAnalysisMembers.Clear()
        End If


        If MyParserObjects Is Nothing Then
            Exit Sub
        End If
        If MyParserObjects.Count <= 0 Then
            Exit Sub
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In MyParserObjects
            ' The clones, not the caller's objects, are stored, and a clone that comes back as
            ' Nothing is skipped. The XML written below therefore matches exactly what was kept.
            Dim exClone As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = exParserObject.Clone()
            If exClone Is Nothing = False Then
                mvarMemberParserObjects.Add(exClone)
            End If
        Next

        If mvarMemberParserObjects Is Nothing Then
            Exit Sub
        End If
        If mvarMemberParserObjects.Count <= 0 Then
            Exit Sub
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In mvarMemberParserObjects

            Dim exElement As System.Xml.XmlElement = Me.ABCAnalysisClient.ABCDocument.CreateElement("ABCMember")
            ' The "type" text is the enum's first declared name, and GetMemberMember accepts only
            ' "Member" or "ChildMember". Renaming those enum values would make saved selections unreadable.
            ' Attribute names, including the spelling HeirarchyUniqueName, must match what the
            ' reader expects.
            exElement.SetAttribute("type", DeclaredName(exParserObject.ObjectType))
            exElement.SetAttribute("DimensionUniqueName", exParserObject.DimensionUniqueName)
            exElement.SetAttribute("HeirarchyUniqueName", exParserObject.HierarchyUniqueName)
            exElement.SetAttribute("LevelUniqueName", exParserObject.LevelUniqueName)
            exElement.SetAttribute("LevelDepth", exParserObject.LevelDepth.ToString)
            exElement.SetAttribute("UniqueName", exParserObject.UniqueName)
            mvarItemMembers.AppendChild(exElement)
        Next

        ' A second save persists the new child elements. Each call to this method saves twice
        ' whenever it gets this far.
        Me.ABCAnalysisClient.SaveDocument()

    End Sub

    ''' <summary>
    ''' Same steps as AddMemberMembers, writing ABCMeasure elements. Because the measure wrapper is
    ''' set to Nothing, ABCAnalysisMeasure later picks the first measure of the new selection.
    ''' </summary>
    Friend Sub AddMeasureMembers(ByRef MyParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects)

        If Me.ABCAnalysisClient.ABCDocument Is Nothing = True Then
            Exit Sub
        End If

        If mvarItemMeasures Is Nothing Then
            Exit Sub
        End If

        If mvarItemMeasures.ChildNodes.Count > 0 Then
            mvarItemMeasures.RemoveAll()
        End If
        Me.ABCAnalysisClient.SaveDocument()

        If mvarMeasureParserObjects Is Nothing = False Then
            mvarMeasureParserObjects.Clear()
        End If

        If Not mvarABCAnalysisMeasure Is Nothing Then
            mvarABCAnalysisMeasure = Nothing
        End If

        If MyParserObjects Is Nothing Then
            Exit Sub
        End If
        If MyParserObjects.Count <= 0 Then
            Exit Sub
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In MyParserObjects
            Dim exClone As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = exParserObject.Clone()
            If exClone Is Nothing = False Then
                mvarMeasureParserObjects.Add(exClone)
            End If
        Next

        If mvarMeasureParserObjects Is Nothing Then
            Exit Sub
        End If
        If mvarMeasureParserObjects.Count <= 0 Then
            Exit Sub
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In mvarMeasureParserObjects

            Dim exElement As System.Xml.XmlElement = Me.ABCAnalysisClient.ABCDocument.CreateElement("ABCMeasure")
            exElement.SetAttribute("type", DeclaredName(exParserObject.ObjectType))
            exElement.SetAttribute("DimensionUniqueName", exParserObject.DimensionUniqueName)
            exElement.SetAttribute("HeirarchyUniqueName", exParserObject.HierarchyUniqueName)
            exElement.SetAttribute("LevelUniqueName", exParserObject.LevelUniqueName)
            exElement.SetAttribute("LevelDepth", exParserObject.LevelDepth.ToString)
            exElement.SetAttribute("UniqueName", exParserObject.UniqueName)
            mvarItemMeasures.AppendChild(exElement)
        Next

        Me.ABCAnalysisClient.SaveDocument()

    End Sub

    ''' <summary>
    ''' Same steps as AddMemberMembers, writing ABCFilterMember elements and clearing the filter
    ''' view, so that its getter can rebuild it from the new parser objects.
    ''' </summary>
    Friend Sub AddFilterMembers(ByRef MyParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects)

        If Me.ABCAnalysisClient.ABCDocument Is Nothing = True Then
            Exit Sub
        End If

        If mvarItemFilterMembers Is Nothing Then
            Exit Sub
        End If

        If mvarItemFilterMembers.ChildNodes.Count > 0 Then
            mvarItemFilterMembers.RemoveAll()
        End If
        Me.ABCAnalysisClient.SaveDocument()

        If mvarFilterParserObjects Is Nothing = False Then
            mvarFilterParserObjects.Clear()
        End If


        If mvarABCAnalysisFilterMembers Is Nothing = False Then
            mvarABCAnalysisFilterMembers.Clear()
        End If

        If MyParserObjects Is Nothing Then
            Exit Sub
        End If
        If MyParserObjects.Count <= 0 Then
            Exit Sub
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In MyParserObjects
            Dim exClone As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = exParserObject.Clone()
            If exClone Is Nothing = False Then
                mvarFilterParserObjects.Add(exClone)
            End If
        Next

        If mvarFilterParserObjects Is Nothing Then
            Exit Sub
        End If
        If mvarFilterParserObjects.Count <= 0 Then
            Exit Sub
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In mvarFilterParserObjects

            Dim exElement As System.Xml.XmlElement = Me.ABCAnalysisClient.ABCDocument.CreateElement("ABCFilterMember")
            exElement.SetAttribute("type", DeclaredName(exParserObject.ObjectType))
            exElement.SetAttribute("DimensionUniqueName", exParserObject.DimensionUniqueName)
            exElement.SetAttribute("HeirarchyUniqueName", exParserObject.HierarchyUniqueName)
            exElement.SetAttribute("LevelUniqueName", exParserObject.LevelUniqueName)
            exElement.SetAttribute("LevelDepth", exParserObject.LevelDepth.ToString)
            exElement.SetAttribute("UniqueName", exParserObject.UniqueName)
            mvarItemFilterMembers.AppendChild(exElement)
        Next

        Me.ABCAnalysisClient.SaveDocument()

    End Sub

    ''' <summary>
    ''' Returns the cached member selection, loading it from the ABCMembers XML only when the
    ''' collection is empty and the cube is available. A load attempted while the cube cannot be
    ''' fetched returns an empty collection and is tried again on the next call.
    ''' </summary>
    Friend Function GetMemberMembers() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects

        Dim exParserObjectEnum As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum
        exParserObjectEnum = -1

        If MemberParserObjects Is Nothing Then
            mvarMemberParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
        End If
        ' The cube check comes before any XML is read, because GetMemberMember resolves every
        ' entry through Me.Cube.
        If Me.Cube Is Nothing Then
            Return MemberParserObjects
        End If

        If MemberParserObjects.Count > 0 Then
            Return MemberParserObjects
        End If

        If mvarItemMembers Is Nothing Then
            Return MemberParserObjects
        End If

        If mvarItemMembers.ChildNodes Is Nothing Then
            Return MemberParserObjects
        End If

        If mvarItemMembers.ChildNodes.Count <= 0 Then
            Return MemberParserObjects
        End If


        ' Entries that no longer resolve against the cube are dropped from memory but stay in the
        ' XML until AddMemberMembers rewrites the container.
        For Each exChildElement As System.Xml.XmlElement In mvarItemMembers.ChildNodes
            If exChildElement.Name.Equals("ABCMember") = True Then
                Dim exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
                exParserObject = GetMemberMember(exChildElement)
                If exParserObject Is Nothing = False Then
                    MemberParserObjects.Add(exParserObject)
                End If
            End If
        Next

        Return MemberParserObjects

    End Function

    ''' <summary>
    ''' Same loading rules as GetMemberMembers, applied to ABCFilterMember elements through
    ''' GetFilterMember.
    ''' </summary>
    Friend Function GetFilterMembers() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects

        Dim exParserObjectEnum As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum
        exParserObjectEnum = -1

        If FilterParserObjects Is Nothing Then
            mvarFilterParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
        End If
        If Me.Cube Is Nothing Then
            Return FilterParserObjects
        End If

        If FilterParserObjects.Count > 0 Then
            Return FilterParserObjects
        End If

        If mvarItemFilterMembers Is Nothing Then
            Return FilterParserObjects
        End If

        If mvarItemFilterMembers.ChildNodes Is Nothing Then
            Return FilterParserObjects
        End If

        If mvarItemFilterMembers.ChildNodes.Count <= 0 Then
            Return FilterParserObjects
        End If


        For Each exChildElement As System.Xml.XmlElement In mvarItemFilterMembers.ChildNodes
            If exChildElement.Name.Equals("ABCFilterMember") = True Then
                Dim exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
                exParserObject = GetFilterMember(exChildElement)
                If exParserObject Is Nothing = False Then
                    FilterParserObjects.Add(exParserObject)
                End If
            End If
        Next

        Return FilterParserObjects

    End Function

    ''' <summary>
    ''' Same loading rules as GetMemberMembers, applied to ABCMeasure elements through GetMeasure.
    ''' </summary>
    Friend Function GetMeasureMembers() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects

        Dim exParserObjectEnum As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum
        exParserObjectEnum = -1

        If MeasureParserObjects Is Nothing Then
            mvarMeasureParserObjects = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)
        End If
        If Me.Cube Is Nothing Then
            Return MeasureParserObjects
        End If

        If MeasureParserObjects.Count > 0 Then
            Return MeasureParserObjects
        End If

        If mvarItemMeasures Is Nothing Then
            Return MeasureParserObjects
        End If

        If mvarItemMeasures.ChildNodes Is Nothing Then
            Return MeasureParserObjects
        End If

        If mvarItemMeasures.ChildNodes.Count <= 0 Then
            Return MeasureParserObjects
        End If


        For Each exChildElement As System.Xml.XmlElement In mvarItemMeasures.ChildNodes
            If exChildElement.Name.Equals("ABCMeasure") = True Then
                Dim exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
                exParserObject = GetMeasure(exChildElement)
                If exParserObject Is Nothing = False Then
                    MeasureParserObjects.Add(exParserObject)
                End If
            End If
        Next

        Return MeasureParserObjects

    End Function


    ''' <summary>
    ''' Writes the simulation type and both segment texts, then saves once. Only the segments the
    ''' type needs are written. For example, ABCD with segment numbers 10, 20, 30 and 40 produces
    ''' "A:10;B:20;C:30;D:40;".
    ''' </summary>
    Friend Sub SetSimulation(ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
        Try
            Dim exValueXML As String = String.Empty

            ' The attribute is changed before the texts are built. If a later step throws, the
            ' swallowed exception leaves the new type in memory without a save.
            mvarItemSimulation.SetAttribute("value", DeclaredName(MyABCAnalysisSimulation.Simulation))

            exValueXML = "A:" & MyABCAnalysisSimulation.SegmentNumber_A.ToString & ";"
            exValueXML &= "B:" & MyABCAnalysisSimulation.SegmentNumber_B.ToString & ";"
            exValueXML &= "C:" & MyABCAnalysisSimulation.SegmentNumber_C.ToString & ";"

            Select Case MyABCAnalysisSimulation.Simulation
                Case SimulationType.Simulation_ABCD

                    exValueXML &= "D:" & MyABCAnalysisSimulation.SegmentNumber_D.ToString & ";"

                Case SimulationType.Simulation_ABCDE

                    exValueXML &= "D:" & MyABCAnalysisSimulation.SegmentNumber_D.ToString & ";"
                    exValueXML &= "E:" & MyABCAnalysisSimulation.SegmentNumber_E.ToString & ";"

                Case SimulationType.Simulation_ABCDEF

                    exValueXML &= "D:" & MyABCAnalysisSimulation.SegmentNumber_D.ToString & ";"
                    exValueXML &= "E:" & MyABCAnalysisSimulation.SegmentNumber_E.ToString & ";"
                    exValueXML &= "F:" & MyABCAnalysisSimulation.SegmentNumber_F.ToString & ";"

            End Select

            ' The text replaces the value of the first child, which InitialiseDocument creates as
            ' a CDATA section. When there is no simulation node, this line throws and the Catch
            ' skips the save.
            mvarItemSimulationMembers.ChildNodes(0).Value = exValueXML

            exValueXML = String.Empty

            ' Contributions follow the same layout, one letter and value per segment, each
            ' followed by a semicolon.
            exValueXML = "A:" & MyABCAnalysisSimulation.SegmentContribution_A.ToString & ";"
            exValueXML &= "B:" & MyABCAnalysisSimulation.SegmentContribution_B.ToString & ";"
            exValueXML &= "C:" & MyABCAnalysisSimulation.SegmentContribution_C.ToString & ";"

            Select Case MyABCAnalysisSimulation.Simulation
                Case SimulationType.Simulation_ABCD

                    exValueXML &= "D:" & MyABCAnalysisSimulation.SegmentContribution_D.ToString & ";"

                Case SimulationType.Simulation_ABCDE

                    exValueXML &= "D:" & MyABCAnalysisSimulation.SegmentContribution_D.ToString & ";"
                    exValueXML &= "E:" & MyABCAnalysisSimulation.SegmentContribution_E.ToString & ";"

                Case SimulationType.Simulation_ABCDEF

                    exValueXML &= "D:" & MyABCAnalysisSimulation.SegmentContribution_D.ToString & ";"
                    exValueXML &= "E:" & MyABCAnalysisSimulation.SegmentContribution_E.ToString & ";"
                    exValueXML &= "F:" & MyABCAnalysisSimulation.SegmentContribution_F.ToString & ";"

            End Select

            mvarItemSimulationContributions.ChildNodes(0).Value = exValueXML

            Me.ABCAnalysisClient.SaveDocument()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Points the saved parameter at another server, database or cube. An empty argument keeps that
    ''' part. The comparison ignores case, so a change of case alone is not written. The XML CDATA
    ''' values and the name fields are updated here, and the document is saved once if any of them
    ''' changed.
    ''' </summary>
    Public Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "", Optional ByRef MyCubeName As String = "")
        ' All three CDATA nodes must exist, which is the case once initialisation has got past the
        ' name checks. Otherwise the call does nothing.
        If mvarItemServer Is Nothing Then Exit Sub
        If mvarItemDatabase Is Nothing Then Exit Sub
        If mvarItemCube Is Nothing Then Exit Sub

        Dim exIsChanged As Boolean = False

        Try

            If MyServerName <> "" Then
                If MyServerName.ToUpper.Equals(mvarServerName.ToUpper) = False Then
                    If Not mvarItemServer Is Nothing Then
                        mvarItemServer.Value = MyServerName
                        mvarServerName = MyServerName
                        exIsChanged = True
                    End If
                End If
            End If


            If MyDatabaseName <> "" Then
                If MyDatabaseName.ToUpper.Equals(mvarDatabaseName.ToUpper) = False Then
                    If Not mvarItemDatabase Is Nothing Then
                        mvarItemDatabase.Value = MyDatabaseName
                        mvarDatabaseName = MyDatabaseName
                        exIsChanged = True
                    End If
                End If
            End If


            If MyCubeName <> "" Then
                If MyCubeName.ToUpper.Equals(mvarCubeName.ToUpper) = False Then
                    If Not mvarItemCube Is Nothing Then
                        mvarItemCube.Value = MyCubeName
                        mvarCubeName = MyCubeName
                        exIsChanged = True
                    End If
                End If
            End If

            If exIsChanged = True Then

                Me.ABCAnalysisClient.SaveDocument()

                ' After a save, the cached cube is checked against the new names, each compared
                ' ignoring case. On any mismatch it is dropped, so the next read of Cube fetches
                ' the cube for the new connection.
                If Not mvarCube Is Nothing = True Then

                    exIsChanged = False

                    If Not mvarCube.Server.NetworkName.ToUpper.Equals(mvarServerName.ToUpper) = True Then
                        exIsChanged = True
                    End If

                    If Not exIsChanged = True Then
                        If Not mvarCube.Database.Name.ToUpper.Equals(mvarDatabaseName.ToUpper) = True Then
                            exIsChanged = True
                        End If
                    End If


                    If Not exIsChanged = True Then
                        If Not mvarCube.Name.ToUpper.Equals(mvarCubeName.ToUpper) = True Then
                            exIsChanged = True
                        End If
                    End If

                    If exIsChanged = True Then
                        mvarCube = Nothing
                    End If

                End If


            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the first child when that child is a CDATA section, and "" when
    ''' the element or its child is missing or of another node type.
    ''' </summary>
    Public Property ItemComments() As String
        Get
            Dim exResult As String = ""

            If mvarItemComments Is Nothing Then
                Return exResult
            End If
            If mvarItemComments.ChildNodes Is Nothing Then
                Return exResult
            End If
            If mvarItemComments.ChildNodes.Count <= 0 Then
                Return exResult
            End If

            If mvarItemComments.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                Dim exCDataSection As System.Xml.XmlCDataSection = DirectCast(mvarItemComments.ChildNodes(0), System.Xml.XmlCDataSection)
                exResult = exCDataSection.Value
            End If

            Return exResult.Trim
        End Get
        Set(ByVal Value As String)
            Dim exCDataSection As System.Xml.XmlCDataSection

            ' The setter creates the Comments element when missing, adds a CDATA child when the
            ' element is empty, or overwrites the existing CDATA. Each case saves immediately.
            If mvarItemComments Is Nothing Then
                mvarItemComments = Me.ABCAnalysisClient.ABCDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemComments.ChildNodes Is Nothing Or mvarItemComments.ChildNodes.Count <= 0 Then
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemComments.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                exCDataSection = DirectCast(mvarItemComments.ChildNodes(0), System.Xml.XmlCDataSection)
                exCDataSection.Value = Value
                Me.ABCAnalysisClient.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives code inside the assembly direct access to the element this object reads and writes.
    ''' </summary>
    Friend ReadOnly Property ItemRoot() As System.Xml.XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property

    Friend ReadOnly Property ItemName() As System.Xml.XmlCDataSection
        Get
            Return mvarItemName
        End Get
    End Property

    ''' <summary>
    ''' Both XML getters return "" when no root element was given, and otherwise reflect the
    ''' document as it currently stands in memory, including unsaved changes.
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim exResult As String = String.Empty

        If mvarItemRoot Is Nothing Then
            Return exResult
        End If

        exResult = mvarItemRoot.InnerXml
        Return exResult
    End Function

    Public Function GetOuterXML() As String
        Dim exResult As String = String.Empty

        If mvarItemRoot Is Nothing Then
            Return exResult
        End If

        exResult = mvarItemRoot.OuterXml
        Return exResult
    End Function

    ''' <summary>
    ''' Uses the same get and set pattern as ItemComments, applied to the Body element: the getter
    ''' returns trimmed CDATA text, and the setter creates, fills or overwrites the CDATA and then
    ''' saves.
    ''' </summary>
    Public Property ItemBody() As String
        Get
            Dim exResult As String = ""

            If mvarItemBody Is Nothing Then
                Return exResult
            End If
            If mvarItemBody.ChildNodes Is Nothing Then
                Return exResult
            End If
            If mvarItemBody.ChildNodes.Count <= 0 Then
                Return exResult
            End If

            If mvarItemBody.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                Dim exCDataSection As System.Xml.XmlCDataSection = DirectCast(mvarItemBody.ChildNodes(0), System.Xml.XmlCDataSection)
                exResult = exCDataSection.Value
            End If

            Return exResult.Trim
        End Get
        Set(ByVal Value As String)
            Dim exCDataSection As System.Xml.XmlCDataSection

            If mvarItemBody Is Nothing Then
                mvarItemBody = Me.ABCAnalysisClient.ABCDocument.CreateElement("Body")
                mvarItemRoot.AppendChild(mvarItemBody)
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemBody.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemBody.ChildNodes Is Nothing Or mvarItemBody.ChildNodes.Count <= 0 Then
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemBody.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemBody.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                exCDataSection = DirectCast(mvarItemBody.ChildNodes(0), System.Xml.XmlCDataSection)
                exCDataSection.Value = Value
                Me.ABCAnalysisClient.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same pattern as ItemComments, applied to the RootNode element. A first child that
    ''' is not a CDATA section makes the setter do nothing.
    ''' </summary>
    Public Property ItemRootNode() As String
        Get
            Dim exResult As String = ""

            If mvarItemRootNode Is Nothing Then
                Return exResult
            End If
            If mvarItemRootNode.ChildNodes Is Nothing Then
                Return exResult
            End If
            If mvarItemRootNode.ChildNodes.Count <= 0 Then
                Return exResult
            End If

            If mvarItemRootNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                Dim exCDataSection As System.Xml.XmlCDataSection = DirectCast(mvarItemRootNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exResult = exCDataSection.Value
            End If

            Return exResult.Trim
        End Get
        Set(ByVal Value As String)
            Dim exCDataSection As System.Xml.XmlCDataSection

            If mvarItemRootNode Is Nothing Then
                mvarItemRootNode = Me.ABCAnalysisClient.ABCDocument.CreateElement("RootNode")
                mvarItemRoot.AppendChild(mvarItemRootNode)
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemRootNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemRootNode.ChildNodes Is Nothing Or mvarItemRootNode.ChildNodes.Count <= 0 Then
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemRootNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemRootNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                exCDataSection = DirectCast(mvarItemRootNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exCDataSection.Value = Value
                Me.ABCAnalysisClient.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same pattern as ItemComments, applied to the ParentNode element.
    ''' </summary>
    Public Property ItemParentNode() As String
        Get
            Dim exResult As String = ""

            If mvarItemParentNode Is Nothing Then
                Return exResult
            End If
            If mvarItemParentNode.ChildNodes Is Nothing Then
                Return exResult
            End If
            If mvarItemParentNode.ChildNodes.Count <= 0 Then
                Return exResult
            End If

            If mvarItemParentNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                Dim exCDataSection As System.Xml.XmlCDataSection = DirectCast(mvarItemParentNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exResult = exCDataSection.Value
            End If

            Return exResult.Trim
        End Get
        Set(ByVal Value As String)
            Dim exCDataSection As System.Xml.XmlCDataSection

            If mvarItemParentNode Is Nothing Then
                mvarItemParentNode = Me.ABCAnalysisClient.ABCDocument.CreateElement("ParentNode")
                mvarItemRoot.AppendChild(mvarItemParentNode)
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemParentNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemParentNode.ChildNodes Is Nothing Or mvarItemParentNode.ChildNodes.Count <= 0 Then
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemParentNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemParentNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                exCDataSection = DirectCast(mvarItemParentNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exCDataSection.Value = Value
                Me.ABCAnalysisClient.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same pattern as ItemComments, applied to the DataNode element.
    ''' </summary>
    Public Property ItemDataNode() As String
        Get
            Dim exResult As String = ""

            If mvarItemDataNode Is Nothing Then
                Return exResult
            End If
            If mvarItemDataNode.ChildNodes Is Nothing Then
                Return exResult
            End If
            If mvarItemDataNode.ChildNodes.Count <= 0 Then
                Return exResult
            End If

            If mvarItemDataNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                Dim exCDataSection As System.Xml.XmlCDataSection = DirectCast(mvarItemDataNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exResult = exCDataSection.Value
            End If

            Return exResult.Trim
        End Get
        Set(ByVal Value As String)
            Dim exCDataSection As System.Xml.XmlCDataSection

            If mvarItemDataNode Is Nothing Then
                mvarItemDataNode = Me.ABCAnalysisClient.ABCDocument.CreateElement("DataNode")
                mvarItemRoot.AppendChild(mvarItemDataNode)
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemDataNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemDataNode.ChildNodes Is Nothing Or mvarItemDataNode.ChildNodes.Count <= 0 Then
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemDataNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemDataNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                exCDataSection = DirectCast(mvarItemDataNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exCDataSection.Value = Value
                Me.ABCAnalysisClient.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same pattern as ItemComments, applied to the SummaryNode element.
    ''' </summary>
    Public Property ItemSummaryNode() As String
        Get
            Dim exResult As String = ""

            If mvarItemSummaryNode Is Nothing Then
                Return exResult
            End If
            If mvarItemSummaryNode.ChildNodes Is Nothing Then
                Return exResult
            End If
            If mvarItemSummaryNode.ChildNodes.Count <= 0 Then
                Return exResult
            End If

            If mvarItemSummaryNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                Dim exCDataSection As System.Xml.XmlCDataSection = DirectCast(mvarItemSummaryNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exResult = exCDataSection.Value
            End If

            Return exResult.Trim
        End Get
        Set(ByVal Value As String)
            Dim exCDataSection As System.Xml.XmlCDataSection

            If mvarItemSummaryNode Is Nothing Then
                mvarItemSummaryNode = Me.ABCAnalysisClient.ABCDocument.CreateElement("SummaryNode")
                mvarItemRoot.AppendChild(mvarItemSummaryNode)
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemSummaryNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemSummaryNode.ChildNodes Is Nothing Or mvarItemSummaryNode.ChildNodes.Count <= 0 Then
                exCDataSection = Me.ABCAnalysisClient.ABCDocument.CreateCDataSection(Value)
                mvarItemSummaryNode.AppendChild(exCDataSection)
                Me.ABCAnalysisClient.SaveDocument()
            ElseIf mvarItemSummaryNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                exCDataSection = DirectCast(mvarItemSummaryNode.ChildNodes(0), System.Xml.XmlCDataSection)
                exCDataSection.Value = Value
                Me.ABCAnalysisClient.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Groups the filter members by hierarchy and returns the comma-separated list of slicer
    ''' members, without the WHERE keyword or parentheses. A hierarchy with several members is
    ''' represented by an aggregated calculated member, whose definitions are returned through
    ''' MyWithMdx.
    ''' </summary>
    Public Function GetWhereClause(ByRef MyWithMdx As String) As String

        Dim exResult As String = ""
        Dim exParserHeirarchies As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserHeirarchies
        Dim exUniqueName As String = ""
        Dim exObjectType As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.Member
        Dim exObjectID As String = ""
        Dim exParserHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserHeirarchy
        Dim exParserMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMember
        Dim exIndex As Integer

        ' One ParserHeirarchy is added per filter object, keyed by its hierarchy unique name. When
        ' no filters are selected, the method returns "" and leaves MyWithMdx as it was.
        If Me.FilterParserObjects Is Nothing = False AndAlso Me.FilterParserObjects.Count > 0 Then
            For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.FilterParserObjects
                exParserHeirarchy = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserHeirarchy(exParserObject.HierarchyUniqueName)
                exParserHeirarchies.Add(exParserHeirarchy)
            Next
        End If

        If exParserHeirarchies.Count <= 0 Then
            Return exResult
        End If

        For Each exParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In Me.FilterParserObjects
            exUniqueName = ""
            ' Only objects backed by a server Member contribute their unique name. For any other
            ' object, a member with an empty unique name is added under its hierarchy.
            If exParserObject.ServerObject Is Nothing = False AndAlso exParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                exUniqueName = exParserObject.UniqueName
                exObjectType = exParserObject.ObjectType
                exObjectID = exParserObject.ObjectID
            End If

            exParserMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMember(exUniqueName, exObjectType, exObjectID, True, True)
            ' The collection is indexed by hierarchy unique name, so several filter objects on one
            ' hierarchy all end up in that hierarchy's member list.
            exParserHeirarchy = exParserHeirarchies(exParserObject.HierarchyUniqueName)
            If exParserHeirarchy Is Nothing = False AndAlso exParserMember Is Nothing = False Then
                exParserHeirarchy.ParserMembers.Add(exParserMember)
            End If
        Next

        If exParserHeirarchies.Count <= 0 Then
            Return exResult
        End If

        Dim exParserFilterMembers As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMembers
        Dim exMembers() As String = Nothing
        Dim exWhereMembers() As String = Nothing

        For Each exParserHeirarchy In exParserHeirarchies
            If exParserHeirarchy.ParserMembers Is Nothing = False AndAlso exParserHeirarchy.ParserMembers.Count > 0 Then

                For Each exParserMember In exParserHeirarchy.ParserMembers
                    ' The array is grown one slot per member. It is erased after each hierarchy,
                    ' so it only ever holds the current hierarchy's members.
                    If exMembers Is Nothing Then
                        ReDim exMembers(0)
                    Else
                        ReDim Preserve exMembers(exMembers.GetUpperBound(0) + 1)
                    End If
                    exMembers(exMembers.GetUpperBound(0)) = exParserMember.UniqueName
                Next

                If exMembers Is Nothing = False Then
                    If exMembers.Length > 0 Then

                        If exWhereMembers Is Nothing Then
                            ReDim exWhereMembers(0)
                        Else
                            ReDim Preserve exWhereMembers(exWhereMembers.GetUpperBound(0) + 1)
                        End If

                        ' A hierarchy with exactly one member uses that member directly in the
                        ' list.
                        If exMembers.Length = 1 Then
                            exWhereMembers(exWhereMembers.GetUpperBound(0)) = exMembers(0)
                        Else
                            ' With several members, a calculated member is named after the
                            ' hierarchy with its brackets removed. For example, [Region].[Area]
                            ' becomes [Region].[Area].[MM-Region.Area], defined as Aggregate over
                            ' the braced member list.
                            Dim exMemberName As String = exParserHeirarchy.UniqueName
                            exMemberName = Replace(exMemberName, "[", "")
                            exMemberName = Replace(exMemberName, "]", "")
                            exMemberName = exParserHeirarchy.UniqueName & ".[MM-" & exMemberName & "]"

                            Dim exExpression As String = ""
                            exExpression &= "MEMBER|"
                            exExpression &= exMemberName & "|"
                            exExpression &= "AS|"
                            exExpression &= "'|"
                            exExpression &= "Aggregate" & vbCrLf & "(|"
                            exExpression &= "{|"

                            For exIndex = exMembers.GetLowerBound(0) To exMembers.GetUpperBound(0)
                                If exIndex < exMembers.GetUpperBound(0) Then
                                    exExpression &= exMembers(exIndex) & " ,|"
                                Else
                                    exExpression &= exMembers(exIndex) & " |"
                                End If
                            Next

                            exExpression &= "}|"
                            exExpression &= ")|"
                            exExpression &= "'|"

                            Dim exParserFilterMember As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMember(exParserHeirarchy.UniqueName, exMemberName, exExpression)
                            exParserFilterMembers.Add(exParserFilterMember)

                            exWhereMembers(exWhereMembers.GetUpperBound(0)) = exMemberName
                        End If
                    End If

                    Erase exMembers
                    exMembers = Nothing
                End If
            End If
        Next

        ' Entries are joined with " ,|". For example, two hierarchies give "m1 ,|m2 |".
        If exWhereMembers Is Nothing = False Then
            If exWhereMembers.Length > 0 Then
                For exIndex = exWhereMembers.GetLowerBound(0) To exWhereMembers.GetUpperBound(0)
                    If exIndex < exWhereMembers.GetUpperBound(0) Then
                        exResult &= exWhereMembers(exIndex) & " ,|"
                    Else
                        exResult &= exWhereMembers(exIndex) & " |"
                    End If
                Next
            End If
            Erase exWhereMembers
        Else
            exResult = ""
        End If

        ' MyWithMdx is always reset here. Each aggregated definition is followed by " |", and a
        ' final "|" ends the block when at least one definition exists.
        MyWithMdx = ""

        If exParserFilterMembers Is Nothing = False AndAlso exParserFilterMembers.Count > 0 Then
            For exIndex = 0 To exParserFilterMembers.Count - 1
                MyWithMdx &= exParserFilterMembers(exIndex).FilterMemberExpression & " |"
            Next
            MyWithMdx &= "|"
        End If

        Return exResult

    End Function

#End Region

#End Region

End Class
