' Loads a cube's dimensions and measures from the OLAP server on first use and builds a default
' query from them. Dimensions fills the shared mvarDimensions field by trying four sources in
' turn: a cached ADOMD cube, a refreshed connection, a parameterless ExtractDimensions, and a
' connection-based extraction. It stops at the first source that yields dimensions. The measure
' members read mvarDimensions through MeasureDimensions, so they see measures only after that
' field has been filled, for instance by Dimensions. They then walk the first hierarchy of the
' first measure dimension, its levels, and the default and user measure groups on those levels.
' DefaultMdxCommand and its NON EMPTY variant build a one-axis MDX query from DefaultMeasure and
' the cube name, while the remaining properties hold cube settings and timestamps, some of which
' Dimensions fills in while loading.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms
Imports System.Data
Imports GarroTix.Utility
Imports System.Exception
Imports GarroTix.Orion
Imports GarroTix.Orion.ClassInvariant
Imports System.StringComparison
Imports System.Runtime.CompilerServices
Imports GarroTix
Imports GarroTix.Orion.ObjectTreeOperations
Imports GarroTix.Orion.XmlFolderFileImportExport


Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization

#Region " Cube Properties "

    ''' <summary>
    ''' Returns the cached collection when it holds at least one dimension; otherwise it runs up to
    ''' four loading steps. Each step sits in its own Try whose exception is discarded, so a failing
    ''' source just hands over to the next. Every Finally replaces a missing collection with an
    ''' empty Dimensions(Me), which keeps the Count checks between steps from meeting Nothing. An
    ''' empty result is not treated as cached, so the next read tries all steps again.
    ''' </summary>
    Public ReadOnly Property Dimensions() As Dimensions
        Get

            If Not Me.mvarDimensions Is Nothing Then
                If Me.mvarDimensions.Count > 0 Then
                    Return (Me.mvarDimensions)
                End If
            End If

            ' A name starting with an asterisk skips every loading step and returns the field as
            ' it stands, which can still be Nothing or an empty collection here.
            If Me.Name.StartsWith("*") Then Return Me.mvarDimensions

            Dim ojConnection As AdomdConnection = Nothing
            Dim ojCubeDef As AdomdClient.CubeDef


            ' Ako vec postoji popunjen AdomdCube vadimo dimenzije iz tog cuba
            Try
                ' First step: reuse an ADOMD cube this object already holds, extracting only when
                ' that cube exposes at least one dimension.
                If Not (Me.AdomdCube Is Nothing) Then
                    If Not (Me.AdomdCube.Dimensions Is Nothing) Then
                        If Me.AdomdCube.Dimensions.Count > 0 Then

                            Me.ExtractDimensions(Me.AdomdCube)

                        End If
                    End If
                End If
            Catch ex As Exception

            Finally
                If Me.mvarDimensions Is Nothing Then
                    Me.mvarDimensions = New Dimensions(Me)
                End If
            End Try

            ' A non-empty result from the cached cube ends the search without opening a
            ' connection.
            If Me.mvarDimensions.Count > 0 Then Return Me.mvarDimensions

            ' Ako se prethodno nije ucitala ni jedna dimensija vadimo dimenzije iz cuba
            Try
                ' Second step: metadata is refreshed before the cube is looked up by Name, so the
                ' CubeDef reflects the server's current schema rather than the connection's cached
                ' metadata.
                ojConnection = Me.GetOlapConnection

                ' This step needs an open connection; a missing or closed one goes straight to the
                ' Finally.
                If Not ojConnection Is Nothing AndAlso ojConnection.State = ConnectionState.Open Then

                    ojConnection.RefreshMetadata()

                    ojCubeDef = ojConnection.Cubes(Me.Name)

                    If Not ojCubeDef Is Nothing Then
                        If Not (ojCubeDef.Dimensions Is Nothing) Then
                            If ojCubeDef.Dimensions.Count > 0 Then

                                ' The CubeDef is stored before extraction, so later reads of
                                ' AdomdCube, including the KPI read below, use this definition.
                                Me.mvarAdomdCube = ojCubeDef
                                ' For Oracle servers the dimensions are extracted from the open
                                ' connection; every other server type reads them from the CubeDef.
                                If Not Me.Server.ServerType = OlapServerType.ORACLE Then
                                    Me.ExtractDimensions(ojCubeDef)
                                Else
                                    Try
                                        If Not ojConnection Is Nothing Then

                                            If ojConnection.State = ConnectionState.Open Then

                                                Me.ExtractDimensions(ojConnection)

                                            End If

                                        End If


                                        ' A second extraction runs on a connection newly obtained
                                        ' from GetOlapConnection, and ojConnection keeps that
                                        ' connection for the session ID read that follows. Both
                                        ' attempts share one Try, so an exception in the first
                                        ' skips the second.
                                        ojConnection = Me.GetOlapConnection

                                        If Not ojConnection Is Nothing Then
                                            If ojConnection.State = ConnectionState.Open Then

                                                Me.ExtractDimensions(ojConnection)

                                            End If
                                        End If
                                    Catch ex3 As Exception

                                    End Try

                                End If

                                ' Timestamps are copied only for servers that are neither Mondrian
                                ' nor Essbase. Each copy has its own Try, so a failed read leaves
                                ' that property unchanged and the rest of the step still runs.
                                Try
                                    If Not Me.Server.IsMondrian AndAlso Not Me.Server.IsEssbase Then
                                        Me.LastProcessed = ojCubeDef.LastProcessed
                                    End If
                                Catch ex2 As Exception

                                End Try
                                Try
                                    If Not Me.Server.IsMondrian AndAlso Not Me.Server.IsEssbase Then
                                        Me.LastDataUpdate = ojCubeDef.LastUpdated
                                    End If
                                Catch ex2 As Exception

                                End Try

                                ' na 2005
                                Me.CubeSessionID = ojConnection.SessionID


                                ' ado 
                                Me.AdoMDMjere = Me.AdoMjere_2005


                                ' The measure strings are reset to a new, empty collection on
                                ' every load that reaches this point.
                                Me.MjereStringovi = New GarroTix.Strings.CPStrings


                                ' KPIs are read only for server types other than 2000, Mondrian
                                ' and Essbase, taken from the CubeDef stored above.
                                If Me.ServerType <> OlapServerType.MSOLAPServer_2000 AndAlso Me.ServerType <> OlapServerType.MONDRIAN AndAlso Me.ServerType <> OlapServerType.ESSBASE Then

                                    Me.AdoMDKPIc = Me.AdomdCube.Kpis

                                End If


                            End If
                        End If
                    End If

                End If

            Catch ex As Exception
            Finally


                If Me.mvarDimensions Is Nothing Then
                    Me.mvarDimensions = New Dimensions(Me)
                End If

            End Try

            If Me.mvarDimensions.Count > 0 Then Return Me.mvarDimensions

            ' Third step: the parameterless extraction, used when neither the cached cube nor the
            ' CubeDef produced any dimension.
            Try


                Me.ExtractDimensions()

            Catch ex As Exception
            Finally

                If Me.mvarDimensions Is Nothing Then
                    Me.mvarDimensions = New Dimensions(Me)
                End If
            End Try

            If Me.mvarDimensions.Count > 0 Then Return Me.mvarDimensions

            ' Fourth step: ojConnection may still hold the connection from the second step. If it
            ' is open it is reused; otherwise a new connection is requested and used only when it
            ' comes back open.
            Try

                If Not ojConnection Is Nothing Then

                    ' 23.05.2013
                    ' if MDXConnection problem
                    If ojConnection.State = ConnectionState.Open Then
                        Me.ExtractDimensions(ojConnection)
                    Else
                        ojConnection = Me.GetOlapConnection
                        If Not ojConnection Is Nothing Then
                            If ojConnection.State = ConnectionState.Open Then
                                Me.ExtractDimensions(ojConnection)
                            End If
                        End If
                    End If


                Else
                    ' 23.05.2013
                    ' if MDXConnection problem
                    ojConnection = Me.GetOlapConnection
                    If Not ojConnection Is Nothing Then
                        If ojConnection.State = ConnectionState.Open Then
                            Me.ExtractDimensions(ojConnection)
                        End If
                    End If

                End If

            Catch ex As Exception
            Finally

                If Me.mvarDimensions Is Nothing Then
                    Me.mvarDimensions = New Dimensions(Me)
                End If
            End Try

            ' Can return an empty collection but never Nothing, since each Finally above ensures
            ' the field is set.
            Return Me.mvarDimensions

        End Get
    End Property

    ''' <summary>
    ''' Found once and cached in mvarDefaultMeasure, and the first measure flagged MemberDefault
    ''' wins, with its format stored in DefaultMeasureFormat. While no default measure is found, the
    ''' field stays Nothing and the search repeats on every read. Server types not listed in the
    ''' Select leave the result Nothing.
    ''' </summary>
    Public ReadOnly Property DefaultMeasure() As Measure
        Get
            If Me.mvarDefaultMeasure Is Nothing Then
                Select Case Me.ServerType

                    ' For the 2000 server the Measures list is scanned, and the format is looked
                    ' up through MeasureFormatFromUniqueName_CellSetStart with an empty second
                    ' argument.
                    Case OlapServerType.MSOLAPServer_2000
                        Dim ojMjere As Measures = Me.Measures
                        If ojMjere Is Nothing Then Return Nothing
                        If ojMjere.Count <= 0 Then Return Nothing

                        For Each mjera As Measure In ojMjere
                            If mjera.MemberDefault Then
                                Me.mvarDefaultMeasure = mjera
                                Me.DefaultMeasureFormat = Me.MeasureFormatFromUniqueName_CellSetStart(Me.mvarDefaultMeasure.UniqueName, "")
                                Exit For
                            End If
                        Next


                    ' For the other listed servers the search walks every level of the first
                    ' hierarchy of the first measure dimension. On each level it checks each
                    ' default measure group, then that group's measures, and takes the format
                    ' straight from the matching measure.
                    Case OlapServerType.MSOLAPServer_2005, OlapServerType.MONDRIAN, OlapServerType.ESSBASE, OlapServerType.MSOLAPServer_2005


                        If Me.MeasureDimensions Is Nothing Then
                            Return Nothing
                        ElseIf Me.MeasureDimensions.Count <= 0 Then
                            Return Nothing
                        Else
                            Dim ojLevels As Levels = Me.MeasureDimensions(0).Heirarchies(0).Levels
                            If Not ojLevels Is Nothing AndAlso ojLevels.Count > 0 Then

                                For Each ojLevel As Level In ojLevels
                                    Dim ojMeasureGroups As CPMeasureGroups = ojLevel.DefaultMeasureGroups
                                    If Not ojMeasureGroups Is Nothing AndAlso ojMeasureGroups.Count > 0 Then
                                        For Each ojMeasureGroup As CPMeasureGroup In ojMeasureGroups

                                            If Not ojMeasureGroup.Measures Is Nothing AndAlso ojMeasureGroup.Measures.Count > 0 Then

                                                For Each mjera As Measure In ojMeasureGroup.Measures
                                                    If mjera.MemberDefault Then
                                                        Me.mvarDefaultMeasure = mjera
                                                        Me.DefaultMeasureFormat = mjera.FormatString
                                                        ' This Exit For leaves only the measure loop, and
                                                        ' the check at 265 then leaves the group loop. A
                                                        ' further check then leaves the level loop, so the
                                                        ' first default measure found is kept.
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            If Not Me.mvarDefaultMeasure Is Nothing Then Exit For

                                        Next

                                    End If

                                    If Not Me.mvarDefaultMeasure Is Nothing Then Exit For

                                Next
                            End If
                        End If


                End Select
            End If

            Return Me.mvarDefaultMeasure

        End Get
    End Property
    ''' <summary>
    ''' Reading DefaultMeasure first fills mvarDefaultMeasure, which the following lines read
    ''' directly; with no default measure the result is an empty string. Example: default measure
    ''' [Measures].[Sales] in cube Sales gives SELECT, {, [Measures].[Sales], }, ON AXIS(0), FROM,
    ''' [Sales] on separate lines joined by CRLF.
    ''' </summary>
    Public ReadOnly Property DefaultMdxCommand() As String
        Get
            Dim ojCmd As String = ""
            If Me.DefaultMeasure Is Nothing Then
                Return ojCmd
            End If

            ojCmd &= "SELECT" & vbCrLf
            ojCmd &= "{" & vbCrLf
            ojCmd &= Me.mvarDefaultMeasure.UniqueName & vbCrLf
            ojCmd &= "}" & vbCrLf
            ojCmd &= "ON AXIS(0)" & vbCrLf
            ojCmd &= "FROM" & vbCrLf
            ' The final line carries no trailing line break.
            ojCmd &= "[" & Me.Name & "]"
            Return ojCmd
        End Get

    End Property

    ''' <summary>
    ''' Same query as DefaultMdxCommand with NON EMPTY before the set, so the axis leaves out the
    ''' measure when its cell is empty.
    ''' </summary>
    Public ReadOnly Property DefaultMdxCommandWithNonEmpty() As String
        Get
            Dim ojCmd As String = ""
            If Me.DefaultMeasure Is Nothing Then
                Return ojCmd
            End If

            ojCmd &= "SELECT" & vbCrLf
            ojCmd &= "NON EMPTY" & vbCrLf
            ojCmd &= "{" & vbCrLf
            ojCmd &= Me.mvarDefaultMeasure.UniqueName & vbCrLf
            ojCmd &= "}" & vbCrLf
            ojCmd &= "ON AXIS(0)" & vbCrLf
            ojCmd &= "FROM" & vbCrLf
            ojCmd &= "[" & Me.Name & "]"
            Return ojCmd
        End Get

    End Property

    '28.05.2013
    ' Za ORABI
    Public ReadOnly Property MeasureLevel As Level
        Get
            ' Gives the first level of the first hierarchy of the first measure dimension, or
            ' Nothing when there is no measure dimension or that hierarchy has no levels.
            ' MeasureFromUniqueName and MeasureFormatString search only this level's groups.
            If Me.MeasureDimensions Is Nothing Then
                Return Nothing
            ElseIf Me.MeasureDimensions.Count <= 0 Then
                Return Nothing
            Else
                Dim ojLevels As Levels = Me.MeasureDimensions(0).Heirarchies(0).Levels

                If Not ojLevels Is Nothing AndAlso ojLevels.Count > 0 Then
                    Return ojLevels(0)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property


    ''' <summary>
    ''' Searches the measure level in two passes. The exact pass compares unique names with a
    ''' case-sensitive ordinal Equals, checking default groups before user groups, and returns the
    ''' first hit. If nothing matches, the suffix pass treats the argument as a base measure name
    ''' with one of eight suffixes: Sum or Avg combined with YTD, QTD, MTD or WTD.
    ''' </summary>
    Public ReadOnly Property MeasureFromUniqueName(ByVal MeasureUniqueName As String) As Measure
        Get


            ' Dodao za ORA REL , PIV
            Dim ojMeasureLevel As Level = Nothing
            ojMeasureLevel = Me.MeasureLevel

            If ojMeasureLevel Is Nothing Then Return Nothing
            ' A level with no groups of either kind gives Nothing before any search starts.
            If ojMeasureLevel.DefaultMeasureGroups.Count = 0 AndAlso ojMeasureLevel.UserMeasureGroups.Count = 0 Then Return Nothing


            Dim mjera As Measure = Nothing
            If ojMeasureLevel.DefaultMeasureGroups.Count > 0 Then
                For Each m As CPMeasureGroup In ojMeasureLevel.DefaultMeasureGroups
                    ' Nothing entries and groups without measures are skipped in every loop of
                    ' both passes.
                    If m Is Nothing Then Continue For
                    If m.Measures.Count <= 0 Then Continue For
                    For Each mjera In m.Measures
                        If mjera.UniqueName.Equals(MeasureUniqueName) Then Return mjera
                    Next
                Next
            End If

            If ojMeasureLevel.UserMeasureGroups.Count > 0 Then
                For Each m As CPMeasureGroup In ojMeasureLevel.UserMeasureGroups
                    If m Is Nothing Then Continue For
                    If m.Measures.Count <= 0 Then Continue For
                    For Each mjera In m.Measures
                        If mjera.UniqueName.Equals(MeasureUniqueName) Then Return mjera
                    Next
                Next
            End If
            Try

                ' ORA REL
                ' Ako se ne nadje tacna mera postojace greska u nazivu, ORA REL dodaje ono sto je iza Measures.[.., 
                ' user mogao da promeni ali je to relativni naziv
                If ojMeasureLevel.DefaultMeasureGroups.Count > 0 Then

                    For Each m As CPMeasureGroup In ojMeasureLevel.DefaultMeasureGroups
                        If m Is Nothing Then Continue For
                        If m.Measures.Count <= 0 Then Continue For
                        For Each mjera In m.Measures
                            ' Example: for a measure named Sales, the argument [Measures].[Sales
                            ' (Sum-YTD)] matches this first check. The result is the Sales measure
                            ' indexed with the label Accumulated annual values and seven empty
                            ' strings. The argument [Measures].[Sales] alone would have matched in
                            ' the exact pass instead.
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-YTD)]") Then Return mjera("Accumulated annual values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-QTD)]") Then Return mjera("Accumulated quarterly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-MTD)]") Then Return mjera("Accumulated monthly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-WTD)]") Then Return mjera("Accumulated weekly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-YTD)]") Then Return mjera("Average annual values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-QTD)]") Then Return mjera("Average quarterly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-MTD)]") Then Return mjera("Average monthly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-WTD)]") Then Return mjera("Average weekly values", "", "", "", "", "", "", "")

                        Next
                    Next
                End If

                ' User groups are tried with the same eight suffixes only after every default
                ' group has failed to match.
                If ojMeasureLevel.UserMeasureGroups.Count > 0 Then

                    For Each m As CPMeasureGroup In ojMeasureLevel.UserMeasureGroups
                        If m Is Nothing Then Continue For
                        If m.Measures.Count <= 0 Then Continue For
                        For Each mjera In m.Measures
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-YTD)]") Then Return mjera("Accumulated annual values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-QTD)]") Then Return mjera("Accumulated quarterly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-MTD)]") Then Return mjera("Accumulated monthly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Sum-WTD)]") Then Return mjera("Accumulated weekly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-YTD)]") Then Return mjera("Average annual values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-QTD)]") Then Return mjera("Average quarterly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-MTD)]") Then Return mjera("Average monthly values", "", "", "", "", "", "", "")
                            If MeasureUniqueName.Equals("[Measures].[" & mjera.Name & " (Avg-WTD)]") Then Return mjera("Average weekly values", "", "", "", "", "", "", "")

                        Next
                    Next
                End If

            Catch ex As Exception
            Finally
                ' Any exception in the suffix pass is discarded, so the property then returns
                ' Nothing, just as it does for an unmatched name.
                mjera = Nothing
            End Try

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Uses the same exact, case-sensitive search as MeasureFromUniqueName over default groups and
    ''' then user groups, but with no suffix pass. It returns the match's FormatString, or an empty
    ''' string when nothing matches. Example: [Measures].[Sales] returns the Sales measure's format,
    ''' while [Measures].[Sales (Sum-YTD)] returns an empty string here.
    ''' </summary>
    Public ReadOnly Property MeasureFormatString(ByVal MeasureUniqueName As String) As String
        Get
            Dim ojMeasureLevel As Level = Nothing
            Dim mjera As Measure = Nothing
            Dim ojMGroup As CPMeasureGroup
            Dim ojCmd As String = ""

            ojMeasureLevel = Me.MeasureLevel
            If ojMeasureLevel Is Nothing Then Return ojCmd
            ' A level with neither default nor user groups returns "" here.
            If ojMeasureLevel.DefaultMeasureGroups.Count = 0 AndAlso ojMeasureLevel.UserMeasureGroups.Count = 0 Then Return ojCmd

            mjera = Nothing

            If ojMeasureLevel.DefaultMeasureGroups.Count > 0 Then
                For Each ojMGroup In ojMeasureLevel.DefaultMeasureGroups
                    If ojMGroup Is Nothing Then Continue For
                    If ojMGroup.Measures.Count <= 0 Then Continue For
                    For Each mjera In ojMGroup.Measures
                        If mjera.UniqueName.Equals(MeasureUniqueName) Then Return mjera.FormatString
                    Next
                Next
            End If
            If ojMeasureLevel.UserMeasureGroups.Count > 0 Then
                For Each ojMGroup In ojMeasureLevel.UserMeasureGroups
                    If ojMGroup Is Nothing Then Continue For
                    If ojMGroup.Measures.Count <= 0 Then Continue For
                    For Each mjera In ojMGroup.Measures
                        If mjera.UniqueName.Equals(MeasureUniqueName) Then Return mjera.FormatString
                    Next
                Next
            End If

            Return ojCmd
        End Get
    End Property

    ''' <summary>
    ''' Checks each link from the measure dimension list down to its first hierarchy, returning
    ''' Nothing at the first missing or empty one.
    ''' </summary>
    Public ReadOnly Property MeasureHeirarchy() As Heirarchy
        Get

            If Me.MeasureDimensions Is Nothing Then
                Return Nothing
            ElseIf Me.MeasureDimensions.Count <= 0 Then
                Return Nothing
            Else
                If Me.MeasureDimensions(0) Is Nothing Then
                    Return Nothing
                ElseIf Me.MeasureDimensions(0).Heirarchies Is Nothing Then
                    Return Nothing
                ElseIf Me.MeasureDimensions(0).Heirarchies.Count <= 0 Then
                    Return Nothing
                Else

                    Return Me.MeasureDimensions(0).Heirarchies(0)
                End If

            End If

        End Get
    End Property

    ''' <summary>
    ''' Created on first read and kept, so every caller shares one MeasureGroups instance for this
    ''' cube.
    ''' </summary>
    Public ReadOnly Property MeasureGroups() As MeasureGroups
        Get
            If Me.mvarMeasureGroups Is Nothing Then
                Me.mvarMeasureGroups = New MeasureGroups(Me)
            End If
            Return Me.mvarMeasureGroups
        End Get
    End Property

    ''' <summary>
    ''' Returns the Measures collection of the first default measure group, on any level of the
    ''' first measure hierarchy, that has at least one measure. Only that one group's collection is
    ''' returned, so measures in later groups and in user groups are left out. Nothing means no such
    ''' group was found, which also makes the 2000 branch of DefaultMeasure return Nothing.
    ''' </summary>
    Public ReadOnly Property Measures() As Measures
        Get

            ' Dodao za ORA REL , PIV
            Dim ojMeasureLevel As Level
            Dim ojMeasureGroups As CPMeasureGroups
            Dim ojMeasureGroup As CPMeasureGroup


            If Me.MeasureDimensions Is Nothing Then
                Return Nothing
            ElseIf Me.MeasureDimensions.Count <= 0 Then
                Return Nothing
            Else
                Dim ojLevels As Levels = Me.MeasureDimensions(0).Heirarchies(0).Levels
                If Not ojLevels Is Nothing AndAlso ojLevels.Count > 0 Then

                    For Each ojMeasureLevel In ojLevels

                        ojMeasureGroups = ojMeasureLevel.DefaultMeasureGroups
                        If Not ojMeasureGroups Is Nothing AndAlso ojMeasureGroups.Count > 0 Then
                            For Each ojMeasureGroup In ojMeasureGroups
                                If Not ojMeasureGroup.Measures Is Nothing AndAlso ojMeasureGroup.Measures.Count > 0 Then
                                    Return ojMeasureGroup.Measures
                                End If
                            Next

                        End If

                    Next

                End If
            End If

            Return Nothing


        End Get
    End Property

    Public Function GetMeasuresbyCaption() As GarroTix.Strings.CPStrings

        Dim ojMjere As New GarroTix.Strings.CPStrings

        Select Case Me.ServerType

            Case OlapServerType.MSOLAPServer_2000


            Case OlapServerType.MSOLAPServer_2005

        End Select

        Return ojMjere

    End Function


    ''' <summary>
    ''' Builds a new filtered collection on each read from the backing field, not from the
    ''' Dimensions property, so it starts no loading and reflects only what is already cached.
    ''' </summary>
    Public ReadOnly Property MeasureDimensions() As Dimensions
        Get
            Dim ojDimensions As New Dimensions(Me)
            If Me.mvarDimensions.Count > 0 Then
                For Each ojD As Dimension In Me.mvarDimensions
                    If ojD.IsMeasureDimension Then ojDimensions.Add(ojD)
                Next
            End If
            Return ojDimensions
        End Get
    End Property

    ''' <summary>
    ''' Filters the cached field the same way as MeasureDimensions, keeping dimensions flagged
    ''' IsStandardDimension, and returns a fresh collection on each read.
    ''' </summary>
    Public ReadOnly Property StandardDimensions() As Dimensions
        Get
            Dim ojDimensions As New Dimensions(Me)
            If Me.mvarDimensions.Count > 0 Then
                For Each ojD As Dimension In Me.mvarDimensions
                    If ojD.IsStandardDimension Then ojDimensions.Add(ojD)
                Next
            End If
            Return ojDimensions
        End Get
    End Property

    ''' <summary>
    ''' Time dimensions are filtered the same way; a dimension flagged as both time and standard
    ''' appears in both this list and StandardDimensions.
    ''' </summary>
    Public ReadOnly Property TimeDimensions() As Dimensions
        Get
            Dim ojDimensions As New Dimensions(Me)
            If Me.mvarDimensions.Count > 0 Then
                For Each ojD As Dimension In Me.mvarDimensions
                    If ojD.IsTimeDimension Then ojDimensions.Add(ojD)
                Next
            End If
            Return ojDimensions
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and kept for later reads.
    ''' </summary>
    Public ReadOnly Property CubeViews() As CubeViews
        Get
            If Me.mvarCubeViews Is Nothing Then
                Me.mvarCubeViews = New CubeViews(Me)
            End If

            Return Me.mvarCubeViews

        End Get
    End Property

#End Region

#Region " Package Properties"

    Public ReadOnly Property Database() As Database
        Get
            Return mvarDatabase
        End Get
    End Property

    ''' <summary>
    ''' Server and Client are read through the database on each call, so they need mvarDatabase to
    ''' be set. The loading in Dimensions relies on Server to choose its extraction path and
    ''' timestamp handling.
    ''' </summary>
    Public ReadOnly Property Server() As Server
        Get
            Return mvarDatabase.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarDatabase.Client
        End Get
    End Property

#End Region

#Region " Properties"

    ''' <summary>
    ''' Dimensions uses this value both for the asterisk check and to find the CubeDef on the
    ''' connection, and the MDX properties place it between brackets.
    ''' </summary>
    Public Overloads Overrides Property Name() As String
        Get
            Return Me.mvarName
        End Get
        Set(ByVal Value As String)
            Me.mvarName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.mvarDescription
        End Get
        Set(ByVal Value As String)
            Me.mvarDescription = Value
        End Set
    End Property

    Public Property CreatedOn() As Date
        Get
            Return Me.mvarCreatedOn
        End Get
        Set(ByVal Value As Date)
            Me.mvarCreatedOn = Value
        End Set
    End Property

    Public Property LastShemaUpdate() As Date
        Get
            Return Me.mvarLastShemaUpdate
        End Get
        Set(ByVal Value As Date)
            Me.mvarLastShemaUpdate = Value
        End Set
    End Property


    ''' <summary>
    ''' During the second loading step in Dimensions, this is filled from the CubeDef's LastUpdated,
    ''' as LastProcessed is from its LastProcessed.
    ''' </summary>
    Public Property LastDataUpdate() As Date
        Get
            Return Me.mvarLastDataUpdate
        End Get
        Set(ByVal Value As Date)
            Me.mvarLastDataUpdate = Value
        End Set
    End Property

    Public Property ShemaUpdatedBy() As String
        Get
            Return Me.mvarShemaUpdatedBy
        End Get
        Set(ByVal Value As String)
            Me.mvarShemaUpdatedBy = Value
        End Set
    End Property

    Public Property DataUpdatedBy() As String
        Get
            Return Me.mvarDataUpdatedBy
        End Get
        Set(ByVal Value As String)
            Me.mvarDataUpdatedBy = Value
        End Set
    End Property

    Public Property LastProcessed() As Date
        Get
            Return Me.mvarLastProcessed
        End Get
        Set(ByVal Value As Date)
            Me.mvarLastProcessed = Value
        End Set
    End Property

    Public Property LastUpdated() As Date
        Get
            Return Me.mvarLastUpdated
        End Get
        Set(ByVal Value As Date)
            Me.mvarLastUpdated = Value
        End Set
    End Property

    Public Property Type() As CubeType
        Get
            Return Me.mvarType
        End Get
        Set(ByVal Value As CubeType)
            Me.mvarType = Value
        End Set
    End Property

    ''' <summary>
    ''' IsStandard, IsVirtual, IsMemory and IsDimension each compare Type with a single CubeType
    ''' value, so at most one of them is true at a time.
    ''' </summary>
    Public ReadOnly Property IsStandard() As Boolean
        Get
            Return Me.Type = CubeType.Standard
        End Get
    End Property

    Public ReadOnly Property IsVirtual() As Boolean
        Get
            Return Me.Type = CubeType.Virtual
        End Get
    End Property

    Public ReadOnly Property IsMemory() As Boolean
        Get
            Return Me.Type = CubeType.Memory
        End Get
    End Property


    Public ReadOnly Property IsDimension() As Boolean
        Get
            Return Me.Type = CubeType.Dimension
        End Get
    End Property

    Public Property IsDrillThroughEnabled() As Boolean
        Get
            Return Me.mvarIsDrillThroughEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIsDrillThroughEnabled = Value
        End Set
    End Property

    Public Property IsWriteEnabled() As Boolean
        Get
            Return Me.mvarIsWriteEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIsWriteEnabled = Value
        End Set
    End Property

    Public Property IsLinkable() As Boolean
        Get
            Return Me.mvarIsLinkable
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIsLinkable = Value
        End Set
    End Property

    Public Property IsSqlEnabled() As Boolean
        Get
            Return Me.mvarIsSqlEnabled
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIsSqlEnabled = Value
        End Set
    End Property

    Public Property DefaultMeasureName() As String
        Get
            Return Me.mvarDefaultMeasureName
        End Get
        Set(ByVal Value As String)
            Me.mvarDefaultMeasureName = Value
        End Set
    End Property

    Public Property ProcessOptimizationMode() As CubeProcessOptimization
        Get
            Return Me.mvarProcessOptimizationMode
        End Get
        Set(ByVal Value As CubeProcessOptimization)
            Me.mvarProcessOptimizationMode = Value
        End Set
    End Property

    Public Property IsDefault() As Boolean
        Get
            Return Me.mvarIsDefault
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIsDefault = Value
        End Set
    End Property

    Public Property IsReadWrite() As Boolean
        Get
            Return Me.mvarIsReadWrite
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIsReadWrite = Value
        End Set
    End Property

#End Region

#Region "Variables"


#End Region

End Class
