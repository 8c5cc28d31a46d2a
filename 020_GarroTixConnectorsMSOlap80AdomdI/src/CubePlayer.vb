' Wraps OLAP metadata for measure display folders, measure groups and the dimensions linked to a
' measure group, as elements built on BaseOlapElement. The two ILocalization classes build their
' member collections lazily on first access and answer the cube, database, server and client by
' walking up to their parent. Both cache a short tooltip and rebuild it when the language read by
' reflection from the open main form differs from their own SelectedLanguage.
' MeasureGroupDimension keeps its metadata DataRow and resolves the matching cube dimension once,
' in its constructor.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility
Imports Microsoft.AnalysisServices.Library.Common


#Region "Pomocne klase"

''' <summary>
''' A display folder has no navigation state of its own; every property beyond its name goes through
''' the measure group it was created with.
''' </summary>
Public Class MeasureDisplayFolder
    Inherits BaseOlapElement
    Implements ILocalization

    Private mvarMeasureGroup As CPMeasureGroup
    Private mvarMeasures As Measures


    ''' <summary>
    ''' Only keeps the reference; the Measures collection is not built until first asked for.
    ''' </summary>
    Public Sub New(ByRef MyMeasureGroup As CPMeasureGroup)
        MyBase.New()
        mvarMeasureGroup = MyMeasureGroup
    End Sub


    ''' <summary>
    ''' Built on first read and then reused. It is keyed on the owning measure group, not on this
    ''' folder.
    ''' </summary>
    Public ReadOnly Property Measures() As Measures
        Get
            If mvarMeasures Is Nothing Then mvarMeasures = New Measures(mvarMeasureGroup)
            Return mvarMeasures
        End Get
    End Property

    Public ReadOnly Property MeasureGroup() As CPMeasureGroup
        Get
            Return mvarMeasureGroup
        End Get
    End Property

    ''' <summary>
    ''' Level and everything above it come from mvarMeasureGroup.Level, so a group whose Level is
    ''' Nothing makes each of these getters throw.
    ''' </summary>
    Public ReadOnly Property Level() As Level
        Get
            Return mvarMeasureGroup.Level
        End Get
    End Property
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarMeasureGroup.Level.Heirarchy
        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarMeasureGroup.Level.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarMeasureGroup.Level.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarMeasureGroup.Level.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarMeasureGroup.Level.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarMeasureGroup.Level.Client
        End Get
    End Property


    ''' <summary>
    ''' Empty: the localized text is rebuilt only from ShortTooltip when the language changes.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub

    ''' <summary>
    ''' Starts as English, so until a different language is set mvarCulture stays Nothing.
    ''' </summary>
    Dim mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    Private mvarCulture As System.Globalization.CultureInfo

    ''' <summary>
    ''' The setter maps the language enum to the culture used for the localized resource strings.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)
            ' Setting the current value returns here, so the culture is not created again.
            If mvarSelectedLanguage = Value Then Exit Property
            mvarSelectedLanguage = Value
            ' The first change gives mvarCulture a starting value. Any language not listed in the
            ' Select below keeps that value.
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If

            ' For example, switching from English to French leaves mvarCulture as fr-FR, which
            ' ShortTooltip then hands to the resource class.
            Select Case mvarSelectedLanguage
                Case LanguageEnum.English
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                Case LanguageEnum.Croatian
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                Case LanguageEnum.French
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                Case LanguageEnum.German
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                Case LanguageEnum.Spanish
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Builds a four-line tooltip once and returns the cached text until a language change clears
    ''' it.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' Reads SelectedLanguage from the open form named FormMain by reflection. Any failure,
            ' such as no such form or property, is swallowed and the cached tooltip is kept.
            Try
                ' Ovo ne valja. Lokalizacije bi trebalo napraviti lokalnom 
                ' instancom, a ne globalnim postavkama jezika.
                Dim oApplication As Form = Application.OpenForms.Item("FormMain")
                Dim SelectedLanguageProperty As System.Reflection.PropertyInfo = oApplication.GetType.GetProperty("SelectedLanguage")
                Dim SelectedLanguageValue As Object = SelectedLanguageProperty.GetValue(oApplication, Nothing)
                Dim LanguageEnumValue As LanguageEnum = CType(SelectedLanguageValue, LanguageEnum)

                ' When the main form shows Croatian but this folder still holds English, the
                ' setter sets mvarCulture to hr-HR, the shared resource culture is switched, and
                ' the cache is emptied so the text is rebuilt below.
                If Not LanguageEnumValue = SelectedLanguage Then
                    SelectedLanguage = LanguageEnumValue
                    ' This culture is set on the resource class itself, so it affects the strings
                    ' read by every element, not just this one.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try

            ' Only an empty cache is rebuilt, so a language change must clear mvarShortTooltip
            ' first.
            If mvarShortTooltip.Equals(String.Empty) Then

                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbCrLf

                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Me.Dimension.Name & vbCrLf

                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_MEASURE_GROUP & ": " & Me.MeasureGroup.Name & vbCrLf

                ' The type label is localized, but the value Display Folder is a fixed literal.
                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & ": " & "Display Folder"

            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Nothing fills mvarLongTooltip here, so it returns whatever the base class holds.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip.Equals(String.Empty) Then

                ' glup, placeholder ;-)

            End If
            Return mvarLongTooltip
        End Get
    End Property

End Class

''' <summary>
''' Built from one metadata row of the cube. It owns lazily created dimension and measure
''' collections and delegates database, server and client to the cube.
''' </summary>
Public Class MeasureGroup
    Inherits BaseOlapElement
    Implements ILocalization

    Private mvarCube As Cube
    Private mvarDimensions As MeasureGroupDimensions
    Private mvarMeasures As Measures
    ''' <summary>
    ''' Both flags default to True and are only stored here.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True

    ''' <summary>
    ''' The row must contain the MEASUREGROUP_NAME and MEASUREGROUP_CAPTION columns. The name also
    ''' serves as the unique name.
    ''' </summary>
    Public Sub New(ByRef Cube As Cube, ByVal Row As DataRow)
        MyBase.New()
        mvarCube = Cube
        mvarName = CStr(Row("MEASUREGROUP_NAME"))
        mvarCaption = CStr(Row("MEASUREGROUP_CAPTION"))
        mvarUniqueName = CStr(Row("MEASUREGROUP_NAME"))
    End Sub

    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = Value
        End Set
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with this group as owner, then reused.
    ''' </summary>
    Public ReadOnly Property Dimensions() As MeasureGroupDimensions
        Get
            If mvarDimensions Is Nothing Then mvarDimensions = New MeasureGroupDimensions(Me)
            Return mvarDimensions
        End Get
    End Property

    Public ReadOnly Property Measures() As Measures
        Get
            If mvarMeasures Is Nothing Then mvarMeasures = New Measures(Me)
            Return mvarMeasures
        End Get
    End Property

    ''' <summary>
    ''' These getters use mvarCube, which comes from the constructor.
    ''' </summary>
    Public ReadOnly Property Database() As Database
        Get
            Return mvarCube.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarCube.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarCube.Client
        End Get
    End Property


    ''' <summary>
    ''' Empty, as in MeasureDisplayFolder.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub

    Dim mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    Private mvarCulture As System.Globalization.CultureInfo

    ''' <summary>
    ''' Same language-to-culture mapping as in MeasureDisplayFolder, kept separately per instance.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)
            If mvarSelectedLanguage = Value Then Exit Property
            mvarSelectedLanguage = Value
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If

            Select Case mvarSelectedLanguage
                Case LanguageEnum.English
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                Case LanguageEnum.Croatian
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                Case LanguageEnum.French
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                Case LanguageEnum.German
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                Case LanguageEnum.Spanish
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Same cache-and-refresh flow as the display folder tooltip, but the text is a single
    ''' localized name line ending in a line break.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                ' Ovo ne valja. Lokalizacije bi trebalo napraviti lokalnom 
                ' instancom, a ne globalnim postavkama jezika.
                Dim oApplication As Form = Application.OpenForms.Item("FormMain")
                Dim SelectedLanguageProperty As System.Reflection.PropertyInfo = oApplication.GetType.GetProperty("SelectedLanguage")
                Dim SelectedLanguageValue As Object = SelectedLanguageProperty.GetValue(oApplication, Nothing)
                Dim LanguageEnumValue As LanguageEnum = CType(SelectedLanguageValue, LanguageEnum)

                If Not LanguageEnumValue = SelectedLanguage Then
                    SelectedLanguage = LanguageEnumValue
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try

            ' Rebuilt only after the language check above has cleared the cache.
            If mvarShortTooltip.Equals(String.Empty) Then

                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbCrLf

            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Returns the base class value unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip.Equals(String.Empty) Then

                ' glup, placeholder ;-)

            End If
            Return mvarLongTooltip
        End Get
    End Property

End Class

''' <summary>
''' Links a measure group to one cube dimension through the DIMENSION_UNIQUE_NAME column of its row.
''' </summary>
Public Class MeasureGroupDimension
    Inherits BaseOlapElement

    Private mvarMeasureGroup As MeasureGroup
    ''' <summary>
    ''' The row is the store behind UniqueName: reads and writes go straight to it.
    ''' </summary>
    Private mvarRow As DataRow
    Private mvarDimension As Dimension

    ''' <summary>
    ''' mvarRow must be assigned before the lookup, because UniqueName reads from the row.
    ''' </summary>
    Public Sub New(ByVal MeasureGroup As MeasureGroup, ByVal Row As DataRow)
        MyBase.New()
        mvarMeasureGroup = MeasureGroup
        mvarRow = Row
        ' The lookup runs only here, so later changes to UniqueName do not update mvarDimension or
        ' Name.
        mvarDimension = mvarMeasureGroup.Cube.Dimensions.FindByUniqueName(UniqueName)
        ' If no cube dimension matches, Dimension stays Nothing and Name keeps the base class
        ' default.
        If Not mvarDimension Is Nothing Then Name = mvarDimension.Name
    End Sub

    ''' <summary>
    ''' Overrides the base storage so the value lives in the row; setting it writes the row's
    ''' column.
    ''' </summary>
    Public Overrides Property UniqueName() As String
        Get
            Return CStr(mvarRow("DIMENSION_UNIQUE_NAME"))
        End Get
        Set(ByVal Value As String)
            mvarRow("DIMENSION_UNIQUE_NAME") = Value
        End Set
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarDimension
        End Get
    End Property

    Public ReadOnly Property MeasureGroup() As MeasureGroup
        Get
            Return mvarMeasureGroup
        End Get
    End Property

End Class

#End Region
