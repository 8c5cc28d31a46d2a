' Represents a named group of hierarchies under a dimension, and reaches server, database, cube,
' dimension and client through its parent HierarchyGroups. ShortTooltip reads the language chosen
' on the open main form by reflection and switches the resource culture when it differs. It then
' caches four padded lines naming the server, database, cube and dimension. The cache is cleared
' only on a language change.
Imports System.ComponentModel

Imports C = GarroTix.Connectors.MSOlap80.Constants


Public Class HierarchyGroup
	Inherits BaseOlapElement
	Implements ILocalization

#Region "Variables"
	'ADOMD.NET binding
	Private mvarHierarchyGroups As HierarchyGroups

	'CubePlayer variables
	Private mvarHierarchies As Heirarchies
#End Region

#Region "Constructors"
	''' <summary>
	''' mvarHierarchyGroups must be set before the Heirarchies collection is created, because
	''' Dimension reads it.
	''' </summary>
	Public Sub New(ByRef MyHierarchyGroups As HierarchyGroups, ByVal MyName As String)
		mvarHierarchyGroups = MyHierarchyGroups
		mvarName = MyName
		mvarHierarchies = New Heirarchies(Dimension)
	End Sub
#End Region

#Region "Parent Properties"

	Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
		Get
			Return ObjectTypeEnum.HierarchyGroup
		End Get
	End Property

	Public ReadOnly Property Hierarchies() As Heirarchies
		Get
			Return mvarHierarchies
		End Get
	End Property

	Public ReadOnly Property Server() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server
		Get
			Return mvarHierarchyGroups.Server
		End Get
	End Property

	Public ReadOnly Property Database() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database
		Get
			Return mvarHierarchyGroups.Database
		End Get
	End Property

	Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
		Get
			Return mvarHierarchyGroups.Cube
		End Get
	End Property

	Public ReadOnly Property Dimension() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension
		Get
			Return mvarHierarchyGroups.Dimension
		End Get
	End Property

	Public ReadOnly Property Client() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client
		Get
			Return mvarHierarchyGroups.Client
		End Get
	End Property

#End Region

#Region "Localization"

Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
End Sub

''' <summary>
''' Starts at Default, so the first tooltip read while the main form shows any other language
''' triggers a culture switch.
''' </summary>
Private mvarSelectedLanguage As C.LanguageEnum = C.LanguageEnum.[Default]
Public Property SelectedLanguage As C.LanguageEnum
	Get
		Return mvarSelectedLanguage
	End Get
	Set(value As C.LanguageEnum)
		' On the first change the culture starts as the invariant culture, which
		' CreateSpecificCulture("") returns. English maps to that culture too, and any language
		' missing from the Select Case keeps the previous culture.
		If mvarSelectedLanguage <> value Then
			mvarSelectedLanguage = value
			If mvarCulture Is Nothing Then
				mvarCulture = System.Globalization.CultureInfo.CurrentCulture
				mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
			End If
			Select Case mvarSelectedLanguage
				Case C.LanguageEnum.English
					mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
				Case C.LanguageEnum.Croatian
					mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
				Case C.LanguageEnum.French
					mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
				Case C.LanguageEnum.German
					mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
				Case C.LanguageEnum.Spanish
					mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
			End Select
		End If
	End Set
End Property

Private mvarCulture As System.Globalization.CultureInfo

#End Region

''' <summary>
''' Finds the form named "FormMain" in Application.OpenForms and reads its SelectedLanguage property
''' by reflection. If the form or the property is absent, the exception is swallowed and the cached
''' text is kept. On a language change the shared CubePlayerLocalization culture is set, which
''' affects every later resource lookup, and the cache is emptied.
''' </summary>
Public Overrides ReadOnly Property ShortTooltip As String
	Get
		Try
			'New O2DMP frmMain koji podrzava odabir jezika

			Dim frmMain As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms("FormMain")
			Dim propertyInfo As System.Reflection.PropertyInfo = frmMain.GetType().GetProperty("SelectedLanguage")
			Dim value As Object = propertyInfo.GetValue(frmMain, Nothing)

			' Cast the value to the specific type
			Dim mainFormLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = DirectCast(value, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)

			If mainFormLanguage <> Me.SelectedLanguage Then
				' Ažuriranje lokalizacije
				Me.SelectedLanguage = mainFormLanguage
				My.Resources.CubePlayerLocalization.Culture = mvarCulture
				mvarShortTooltip = ""

			End If

			'End of new o2dmp
		Catch ex As Exception

		End Try


		' Rebuilds the text only when the cache is empty. It uses the padded labels from
		' ReturnCorrectedToolTipTExt in the order server, database, cube, dimension. The Else
		' branch builds the same four lines with unpadded labels.
		If mvarShortTooltip.Equals(String.Empty) = True Then
			Dim myView As String()
			myView = ReturnCorrectedToolTipTExt()

			If myView.Length > 0 Then
				mvarShortTooltip = mvarShortTooltip & myView(0) & ": " & Me.Server.DisplayName & vbCrLf
				mvarShortTooltip = mvarShortTooltip & myView(1) & ": " & Me.Database.Name & vbCrLf
				mvarShortTooltip = mvarShortTooltip & myView(2) & ": " & Me.Cube.Name & vbCrLf
				mvarShortTooltip = mvarShortTooltip & myView(3) & ": " & Me.Dimension.Name & vbCrLf
			Else
				mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & ": " & Me.Server.DisplayName & vbCrLf
				mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & ": " & Me.Database.Name & vbCrLf
				mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & ": " & Me.Cube.Name & vbCrLf
				mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Me.Dimension.Name & vbCrLf
			End If
		End If
		Return mvarShortTooltip
	End Get
End Property

''' <summary>
''' Joins the four labels with "||", splits them back and finds the longest. Each label is padded
''' with two spaces plus one space per character it is shorter than the longest, so the colons line
''' up. For example, labels of 6 and 11 characters get 7 and 2 trailing spaces.
''' </summary>
Private Function ReturnCorrectedToolTipTExt() As String()
	Dim ArrayTemp As String() = Nothing
	Try
		Dim OneElementString As String = _
			My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & "||" & _
			My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & "||" & _
			My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & "||" & _
			My.Resources.CubePlayerLocalization.Z00001_DIMENSION
		Dim MaxLength As String = ""
		Dim ElementLengthDifference As Integer
		Dim AdditionalSeparator As String

		ArrayTemp = Split(OneElementString, "||")

		For Each CurrentString As String In ArrayTemp
			' Because of >=, a tie keeps the later label; only its length is used afterwards.
			If CurrentString.Length >= MaxLength.Length Then
				MaxLength = CurrentString
			End If
		Next CurrentString

		ElementLengthDifference = 0
		OneElementString = ""
		AdditionalSeparator = "  "

		For I As Integer = 0 To ArrayTemp.Length - 1
			ElementLengthDifference = MaxLength.Length - ArrayTemp(I).Length
			AdditionalSeparator = "  "
			For R As Integer = 0 To ElementLengthDifference - 1
				AdditionalSeparator = AdditionalSeparator & " "
			Next R

			ArrayTemp(I) = ArrayTemp(I) & AdditionalSeparator

		Next I
	Catch ex As Exception
	End Try
	Return ArrayTemp
End Function

	''' <summary>
	''' Returns the cached long text unchanged. The empty-check branch does nothing, so this getter
	''' never fills the text.
	''' </summary>
	Public Overrides ReadOnly Property LongTooltip As String
		Get
			If mvarLongTooltip.Equals(String.Empty) = True Then
			End If

			Return mvarLongTooltip
		End Get
	End Property


End Class
