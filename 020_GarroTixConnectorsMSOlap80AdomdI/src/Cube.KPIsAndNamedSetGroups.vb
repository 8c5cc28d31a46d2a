' Builds the cube's localized tooltip text, loads the cube's KPIs from the server and arranges
' them into a tree of groups by display folder, and adds or removes user-defined named set groups.
' KPIs opens an ADOMD connection for the cube's database on first access, copies each KPI's
' metadata into KPI objects and caches them in mvarKPIs. KPIGroups reads that cache, finds the
' smallest and largest GroupLevelDepth, and builds the group tree through CreateKPISubGroups. It
' then uses FindKPIGroup to attach each foldered KPI to its group. Named set groups are checked
' case-insensitively against the default and user lists before the client is asked to register
' them.
#Region "Imports"

Imports System.Linq
Imports System.Xml.Linq
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session

#End Region

''' <summary>
''' Represents the Cube class of the GarroTix.Connectors.MSOlap80.AdomdInterop.Server library.
''' </summary>
''' <remarks>
''' Class encapsulates the functionality of a cube within an Online Analytical Processing (OLAP) database.
''' </remarks>
Partial Public Class Cube
	Inherits BaseOlapElement
	Implements ILocalization

#Region "Class level variables"

#End Region

#Region "Properties"
	''' <summary>
	''' Reads SelectedLanguage from the open form "FormMain" by reflection. When it differs from the
	''' cube's language, the resource culture is switched and the cached text is cleared, so the
	''' tooltip is rebuilt in the new language. Any failure here is swallowed and the cached text is
	''' kept, for example no such form or no such property.
	''' </summary>
	Public Overrides ReadOnly Property ShortTooltip() As String
		Get
			Try
				Dim myForm As Form = Application.OpenForms("FormMain")
				Dim FI As Reflection.PropertyInfo = myForm.GetType.GetProperty("SelectedLanguage")
				Dim o As Object = FI.GetValue(myForm, Nothing)
				Dim LangEnum As Constants.LanguageEnum = DirectCast(o, Constants.LanguageEnum)
				If (LangEnum <> Me.SelectedLanguage) Then
					Me.SelectedLanguage = LangEnum
					My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
					mvarShortTooltip = ""
				End If
			Catch myException As Exception
				'problem getting setting, so keep going
			End Try
			' The text is built only when the cache is empty, so later calls in the same language
			' return the stored string.
			If (mvarShortTooltip.Equals(String.Empty)) Then
				Dim servername As String = Me.Server.DisplayName
				If (ServerType <> OlapServerType.ORACLE) Then
					mvarShortTooltip &= "Microsoft" & vbCrLf
				Else
					mvarShortTooltip &= "Oracle" & vbCrLf
					' CompareMethod.Text makes both replacements case-insensitive, and each
					' removes every occurrence, not only a leading one.
					servername = Replace(servername, "ORACLE:", "", , , CompareMethod.Text)
					servername = Replace(servername, "DATA SOURCE=", "", , , CompareMethod.Text)
				End If

				mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & ": " & servername & vbCrLf
				mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & ": " & Me.Database.Name & vbCrLf
				mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & ": " & Me.Name & vbCrLf
				' A caption line is added only when the caption is non-empty and differs from
				' Name, so an unset caption does not repeat the cube name.
				If ((Me.Caption = "") OrElse (Me.Caption.Equals(Me.Name))) Then
				Else
					mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_CAPTION & ": " & Me.Caption & vbCrLf
				End If
				mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DIMENSIONS_COUNT & ": " & Me.Dimensions.Count.ToString

				If (Me.Description <> "") Then
					mvarShortTooltip &= vbCrLf
					mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DESCRIPTION & vbCrLf & "-----------------" & vbCrLf
					' Long descriptions are cut. For example, a 620-character description becomes
					' its first 500 characters followed by "...".
					If (Me.Description.Length > 500) Then
						mvarShortTooltip &= Me.Description.Substring(0, System.Math.Min(500, Me.Description.Length)) & "..."
					Else
						mvarShortTooltip &= Me.Description
					End If
				End If

			End If
			Return mvarShortTooltip

		End Get
	End Property
	''' <summary>
	''' Returns mvarLongTooltip exactly as stored.
	''' </summary>
	Public Overrides ReadOnly Property LongTooltip() As String
		Get
			If (mvarLongTooltip.Equals(String.Empty)) Then
			End If
			Return mvarLongTooltip
		End Get
	End Property

	''' <summary>
	''' mvarKPIs is assigned before anything is loaded. If loading throws, later calls return
	''' whatever was added so far. The connection string is the server's own with Initial Catalog
	''' set to this cube's database.
	''' </summary>
	Public ReadOnly Property KPIs() As KPIs
		Get
			Dim MyConnection As Session.Connection = Nothing
			Dim AdomdConnection As AdomdConnection
			Dim myCubeDef As CubeDef
			Dim myKpi As Microsoft.AnalysisServices.AdomdClient.Kpi
			Dim ObjectKpi As KPI
			Dim myErrorInfoBase As VirtualErrorInfoBase = Nothing

			' Once the collection exists it is returned even if empty, so the server is queried at
			' most once per cube object.
			If (Not (mvarKPIs Is Nothing)) Then
				Return mvarKPIs
			End If

			If (mvarKPIs Is Nothing) Then mvarKPIs = New KPIs(Me)

			If (mvarKPIs.Count = 0) Then
				MyConnection = Me.Server.GetOlapConnection("", Me.Server.ConnectionString & ";Initial Catalog=" & Me.Database.Name, -1, myErrorInfoBase)
				AdomdConnection = MyConnection.OlapConnection
				myCubeDef = AdomdConnection.Cubes.Item(Me.Name)

				For Each myKpi In myCubeDef.Kpis
					ObjectKpi = New KPI(mvarKPIs, myKpi)
					ObjectKpi.Name = myKpi.Name
					ObjectKpi.Caption = myKpi.Caption
					ObjectKpi.StatusGraphic = myKpi.StatusGraphic
					ObjectKpi.TrendGraphic = myKpi.TrendGraphic
					ObjectKpi.Description = myKpi.Description

					' Only one leading backslash is dropped, so "\Finance\Sales" becomes
					' "Finance\Sales".
					If (myKpi.DisplayFolder <> "") Then
						If (Left(myKpi.DisplayFolder, 1) <> "\") Then
							ObjectKpi.DisplayFolder = myKpi.DisplayFolder
						Else
							ObjectKpi.DisplayFolder = myKpi.DisplayFolder.Substring(1)
						End If
					Else
						ObjectKpi.DisplayFolder = ""
					End If

					' ParentPath is everything before the last backslash: "Finance\Sales" gives
					' "Finance", and "Finance" gives "". KPIs without a folder keep whatever
					' ParentPath and Path the KPI object starts with.
					If (ObjectKpi.DisplayFolder <> "") Then
						Dim myParentPath As String = ObjectKpi.DisplayFolder
						Dim mySlashPosition As Int32 = myParentPath.LastIndexOf("\"c)
						If (mySlashPosition >= 0) Then
							myParentPath = Left(myParentPath, mySlashPosition)
						Else
							myParentPath = ""
						End If
						ObjectKpi.ParentPath = myParentPath
					End If

					' Path is the last segment, so "Finance\Sales" gives "Sales". Split always
					' returns at least one element, so both checks always pass.
					If (ObjectKpi.DisplayFolder <> "") Then
						Dim myPath As String = ObjectKpi.DisplayFolder
						Dim myArray As String() = ObjectKpi.DisplayFolder.Split(New Char(0) {"\"c})
						If (Not (myArray Is Nothing)) Then
							If (myArray.Length > 0) Then
								myPath = myArray(myArray.GetUpperBound(0))
							End If
						End If
						ObjectKpi.Path = myPath
					End If

					' Values from the property list override the StatusGraphic and TrendGraphic
					' copied above. DBNull values are skipped, so the earlier values stay. Both
					' MEASURE_GROUP_NAME and MEASUREGROUP_NAME feed MeasureGroupName, and if both
					' are present the one enumerated later wins.
					If (Not (myKpi.Properties Is Nothing)) Then
						If (myKpi.Properties.Count > 0) Then
							For Each myXMLA_Property As Microsoft.AnalysisServices.AdomdClient.[Property] In myKpi.Properties
								Select Case myXMLA_Property.Name
									Case "KPI_VALUE"
										If (Not (IsDBNull(myKpi.Properties("KPI_VALUE").Value))) Then
											ObjectKpi.ValueExpression = CStr(myKpi.Properties("KPI_VALUE").Value)
										End If
									Case "KPI_GOAL"
										If (Not (IsDBNull(myKpi.Properties("KPI_GOAL").Value))) Then
											ObjectKpi.GoalExpression = CStr(myKpi.Properties("KPI_GOAL").Value)
										End If
									Case "KPI_STATUS"
										If (Not (IsDBNull(myKpi.Properties("KPI_STATUS").Value))) Then
											ObjectKpi.StatusExpression = CStr(myKpi.Properties("KPI_STATUS").Value)
										End If
									Case "KPI_TREND"
										If (Not (IsDBNull(myKpi.Properties("KPI_TREND").Value))) Then
											ObjectKpi.TrendExpression = CStr(myKpi.Properties("KPI_TREND").Value)
										End If
									Case "KPI_STATUS_GRAPHIC"
										If (Not (IsDBNull(myKpi.Properties("KPI_STATUS_GRAPHIC").Value))) Then
											ObjectKpi.StatusGraphic = CStr(myKpi.Properties("KPI_STATUS_GRAPHIC").Value)
										End If
									Case "KPI_TREND_GRAPHIC"
										If (Not (IsDBNull(myKpi.Properties("KPI_TREND_GRAPHIC").Value))) Then
											ObjectKpi.TrendGraphic = CStr(myKpi.Properties("KPI_TREND_GRAPHIC").Value)
										End If
									Case "KPI_WEIGHT"
										If (Not (IsDBNull(myKpi.Properties("KPI_WEIGHT").Value))) Then
											ObjectKpi.WeightExpression = CStr(myKpi.Properties("KPI_WEIGHT").Value)
										End If
									Case "MEASURE_GROUP_NAME"
										If (Not (IsDBNull(myKpi.Properties("MEASURE_GROUP_NAME").Value))) Then
											ObjectKpi.MeasureGroupName = CStr(myKpi.Properties("MEASURE_GROUP_NAME").Value)
										End If
									Case "MEASUREGROUP_NAME"
										If (Not (IsDBNull(myKpi.Properties("MEASUREGROUP_NAME").Value))) Then
											ObjectKpi.MeasureGroupName = CStr(myKpi.Properties("MEASUREGROUP_NAME").Value)
										End If
								End Select
							Next
						End If
					End If

					mvarKPIs.Add(ObjectKpi)
				Next

			End If
			Return mvarKPIs
		End Get
	End Property

	''' <summary>
	''' Returns the cache, creating an empty one if there is none, and never contacts the server. If
	''' this is called before KPIs, KPIs later finds a non-Nothing collection and returns it empty.
	''' </summary>
	Public ReadOnly Property KPIs_Later() As KPIs
		Get
			Dim MyConnection As Connection = Nothing
			Dim myErrorInfoBase As VirtualErrorInfoBase = Nothing

			If (mvarKPIs Is Nothing) Then mvarKPIs = New KPIs(Me)
			If (mvarKPIs.Count = 0) Then
			End If
			Return mvarKPIs
		End Get
	End Property
	''' <summary>
	''' The tree is rebuilt only while mvarKPIGroups is empty. When no KPI lands in a group, every
	''' call repeats the work, although the KPIs themselves stay cached.
	''' </summary>
	Public ReadOnly Property KPIGroups() As KPIGroups
		Get
			Dim KpiIndex As Int32
			Dim myKpi As KPI = Nothing
			Dim myKpiGroup As KPIGroup
			' These sentinels assume depths stay between -100 and 100. With no KPIs they are
			' passed unchanged, and the loop in CreateKPISubGroups then does nothing.
			Dim MinLevelDepth As Int32 = 100
			Dim MaxLevelDepth As Int32 = -100

			If (mvarKPIGroups Is Nothing) Then mvarKPIGroups = New KPIGroups(Me)

			If (mvarKPIGroups.Count = 0) Then
				mvarKPIGroups = Nothing
				mvarKPIGroups = New KPIGroups(Me)

				For KpiIndex = 0 To Me.KPIs.Count - 1
					myKpi = Me.KPIs(KpiIndex)
					MinLevelDepth = System.Math.Min(MinLevelDepth, myKpi.GroupLevelDepth)
					MaxLevelDepth = System.Math.Max(MaxLevelDepth, myKpi.GroupLevelDepth)
				Next

				CreateKPISubGroups(MinLevelDepth, MaxLevelDepth)

				' A foldered KPI is attached only if a group matches both its depth and its
				' folder. A KPI with no match appears in no group and also not in UngroupedKPIs.
				For Each myKpi In Me.KPIs
					If (myKpi.DisplayFolder <> "") Then
						myKpiGroup = FindKPIGroup(myKpi)
						If (Not (myKpiGroup Is Nothing)) Then
							myKpiGroup.Kpis.Add(myKpi)
						End If
					End If
				Next
			End If
			Return mvarKPIGroups
		End Get
	End Property
	''' <summary>
	''' Performs the same steps as KPIGroups on the shared mvarKPIGroups, so whichever property is
	''' read first builds the tree.
	''' </summary>
	Public ReadOnly Property KPIGroups_Later() As KPIGroups
		Get
			Dim KpiIndex As Int32
			Dim myKpi As KPI = Nothing
			Dim myKpiGroup As KPIGroup
			Dim MinLevelDepth As Int32 = 100
			Dim MaxLevelDepth As Int32 = -100

			If (mvarKPIGroups Is Nothing) Then mvarKPIGroups = New KPIGroups(Me)

			If (mvarKPIGroups.Count = 0) Then
				mvarKPIGroups = Nothing
				mvarKPIGroups = New KPIGroups(Me)

				For KpiIndex = 0 To Me.KPIs.Count - 1
					myKpi = Me.KPIs(KpiIndex)
					MinLevelDepth = System.Math.Min(MinLevelDepth, myKpi.GroupLevelDepth)
					MaxLevelDepth = System.Math.Max(MaxLevelDepth, myKpi.GroupLevelDepth)
				Next

				CreateKPISubGroups(MinLevelDepth, MaxLevelDepth)

				For Each myKpi In Me.KPIs
					If (myKpi.DisplayFolder <> "") Then
						myKpiGroup = FindKPIGroup(myKpi)
						If (Not (myKpiGroup Is Nothing)) Then
							myKpiGroup.Kpis.Add(myKpi)
						End If
					End If
				Next
			End If
			Return mvarKPIGroups
		End Get
	End Property
	''' <summary>
	''' Returns a new collection on each call, holding the KPIs whose DisplayFolder is empty.
	''' Reading it loads KPIs if they are not loaded yet.
	''' </summary>
	Public ReadOnly Property UngroupedKPIs() As KPIs
		Get
			Dim myKPI As KPI
			Dim myUngroupedKPIs As New KPIs(Me)

			For Each myKPI In Me.KPIs
				If (myKPI.DisplayFolder = "") Then
					myUngroupedKPIs.Add(myKPI)
				End If
			Next
			Return myUngroupedKPIs
		End Get
	End Property
#End Region

#Region "Private Methods"
	Private Sub CreateKPISubGroups(ByVal MinLevelDepth As Int32, ByVal MaxLevelDepth As Int32)
		Dim KpiIndex As Int32
		Dim myKpi As KPI
		Dim myLevelDepth As Int32

		' KPIs are taken by increasing depth, so that shallower groups already exist when deeper
		' ones are added. Each KPI builds its chain from the top: groups that exist are reused.
		' A minimum depth of 0 or less is skipped.
		For myLevelDepth = If(MinLevelDepth > 0, MinLevelDepth, MinLevelDepth + 1) To MaxLevelDepth
			For KpiIndex = 0 To Me.KPIs.Count - 1
				myKpi = Me.KPIs(KpiIndex)
				If (myKpi.GroupLevelDepth = myLevelDepth) Then
					' Every KPI starts at the top-level collection, with its first path element at
					' level 1.
					CreateKPISubGroup(mvarKPIGroups, myKpi, myKpi.GetPathElement(1), 1)
				End If
			Next
		Next

	End Sub
	''' <summary>
	''' Groups are matched by path element within one collection, so equal names under different
	''' parents stay separate. A new group copies DisplayFolder from the KPI that first reaches it.
	''' If a KPI in "Finance" is processed before one in "Finance\Sales", the Finance group gets
	''' "Finance"; in the reverse order it would get "Finance\Sales". Recursion stops when the next
	''' path element is empty.
	''' </summary>
	Private Sub CreateKPISubGroup(ByRef KPIGroups As KPIGroups, ByRef KPI As KPI, ByVal PathElement As String, ByVal LevelDepth As Int32)
		Dim KPIGroup As KPIGroup
		Dim mySubPath As String

		If (KPIGroups.Exists(PathElement) = False) Then
			KPIGroup = New KPIGroup(KPIGroups, PathElement, KPI.DisplayName, KPI.DisplayFolder, LevelDepth)
			KPIGroups.Add(KPIGroup)
		Else
			KPIGroup = KPIGroups.Item(PathElement)
		End If

		mySubPath = KPI.GetPathElement(LevelDepth + 1)
		If (mySubPath.Length > 0) Then
			CreateKPISubGroup(KPIGroup.KpiSubGroups, KPI, mySubPath, LevelDepth + 1)
		End If

	End Sub
#End Region

#Region "Public Methods"
	''' <summary>
	''' Searches depth-first: each group is tested before its subgroups, and the first group
	''' matching both GroupLevelDepth and DisplayFolder is returned. Returns Nothing when no group
	''' matches.
	''' </summary>
	Public Function FindKPIGroup(ByRef KPI As KPI) As KPIGroup
		Dim SearchedKPIGroup As KPIGroup
		Dim FoundKPIGroup As KPIGroup

		For Each SearchedKPIGroup In mvarKPIGroups
			If ((SearchedKPIGroup.GroupLevelDepth = KPI.GroupLevelDepth) AndAlso (SearchedKPIGroup.DisplayFolder = KPI.DisplayFolder)) Then
				Return SearchedKPIGroup
			End If
			If (SearchedKPIGroup.HasSubgroups = True) Then
				FoundKPIGroup = FindKPIGroup(SearchedKPIGroup, KPI.DisplayFolder, KPI.GroupLevelDepth)
				If (Not (FoundKPIGroup Is Nothing)) Then
					Return FoundKPIGroup
				End If
			End If
		Next
		Return Nothing
	End Function
	''' <summary>
	''' Same search as the public overload, applied to one group's subgroups, with the folder and
	''' depth passed in.
	''' </summary>
	Private Function FindKPIGroup(ByRef KPIGroup As KPIGroup, ByVal DisplayFolder As String, ByVal GroupLevelDepth As Int32) As KPIGroup
		Dim SearchedKPIGroup As KPIGroup
		Dim FoundKPIGroup As KPIGroup

		For Each SearchedKPIGroup In KPIGroup.KpiSubGroups
			If (SearchedKPIGroup.GroupLevelDepth = GroupLevelDepth) AndAlso (SearchedKPIGroup.DisplayFolder = DisplayFolder) Then
				Return SearchedKPIGroup
			End If
			If (SearchedKPIGroup.HasSubgroups = True) Then
				FoundKPIGroup = FindKPIGroup(SearchedKPIGroup, DisplayFolder, GroupLevelDepth)
				If (Not (FoundKPIGroup Is Nothing)) Then
					Return FoundKPIGroup
				End If
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Returns Nothing in each of these cases: no client, a null or empty name, a duplicate name, a
	''' refused registration, or any exception. An exception includes a missing RegisteredClient.
	''' </summary>
	Public Function CreateNamedSetGroup(ByVal MyGroupName As String) As NamedSetGroup
		Try
			Dim myItem As NamedSetGroup = Nothing
			If (Me.Client Is Nothing) Then Return Nothing
			If (MyGroupName Is Nothing) Then Return Nothing
			If (MyGroupName.Equals(String.Empty)) Then Return Nothing

			If (mvarDefaultNamedSetGroups.Count > 0) Then
				For Each myItem In mvarDefaultNamedSetGroups
					' Names are compared in upper case, so "Top" and "TOP" collide. The user sees
					' a message box and no group is created.
					If (myItem.Name.ToUpper.Equals(MyGroupName.ToUpper) = True) Then
						MessageBox.Show("Group name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return Nothing
					End If
				Next
			End If

			If (mvarUserNamedSetGroups.Count > 0) Then
				For Each myItem In mvarUserNamedSetGroups
					If (myItem.Name.ToUpper.Equals(MyGroupName.ToUpper) = True) Then
						MessageBox.Show("Group name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return Nothing
					End If
				Next
			End If

			myItem = Nothing
			myItem = New NamedSetGroup(Me, NamedSetGroupEnum.UserDefinedGroup)
			myItem.Name = MyGroupName
			' For a cube whose UniqueName is "[Sales]", a group named "Top Customers" gets
			' "[Sales].[Top Customers]".
			myItem.UniqueName = Me.UniqueName & ".[" & myItem.Name & "]"
			' The group is added locally only after the client accepts the registration, so the
			' client and the local list stay in step.
			If (Me.Client.RegisteredClient.RegisteredNamedSetGroup(myItem)) Then
				UserNamedSetGroups.Add(myItem)
				Return myItem
			Else
				Return Nothing
			End If
		Catch myException As Exception
		End Try
		Return Nothing
	End Function
	''' <summary>
	''' Returns True whenever the client unregisters the group, even if no local entry matches.
	''' Returns False when the client or RegisteredClient is missing, unregistration is refused, or
	''' an exception occurs.
	''' </summary>
	Public Function RemoveNamedSetGroup(ByRef MyItem As NamedSetGroup) As Boolean
		Dim i As Int32
		Try
			If (Me.Client Is Nothing) Then Return False
			If (Not (Me.Client.RegisteredClient Is Nothing)) Then
				If (Me.Client.RegisteredClient.UnRegisteredNamedSetGroup(MyItem)) Then
					If (UserNamedSetGroups.Count > 0) Then
						Dim exists As Boolean = False
						For i = 0 To mvarUserNamedSetGroups.Count - 1
							If (mvarUserNamedSetGroups.Item(i).Name.ToUpper.Equals(MyItem.Name.ToUpper)) Then
								exists = True
								Exit For
							End If
						Next

						' Exit For leaves i on the matching index. Without a match, i ends at
						' Count, which is why the exists flag guards the removal.
						If (exists) Then mvarUserNamedSetGroups.Remove(mvarUserNamedSetGroups.Item(i))
					End If
					Return True
				End If
				Return False
			End If
		Catch ex As Exception
		End Try
		Return False
	End Function

	''' <summary>
	''' Returns "" when there are no standard dimensions. Otherwise it returns " : " and the count,
	''' then each name on its own line indented by seven spaces, for example " : 2", "
	''' Customer", "       Product".
	''' </summary>
	Public Function GetStandardDimensionsToolTip() As String
		Dim returnString = ""
		Dim dimColl = Me.StandardDimensions
		If dimColl Is Nothing Then
			Return returnString
		End If
		If dimColl.Count <= 0 Then
			Return returnString
		End If
		returnString &= " : " & dimColl.Count.ToString
		For Each item As Dimension In dimColl
			returnString &= vbCrLf
			returnString &= "       " & item.Name
		Next
		Return returnString
	End Function

	''' <summary>
	''' Formats the time dimensions the same way as the standard-dimensions tooltip and returns ""
	''' when there are none.
	''' </summary>
	Public Function GetTimeDimensionsToolTip() As String
		Dim returnString = ""
		Dim dimColl = Me.TimeDimensions
		If dimColl Is Nothing Then
			Return returnString
		End If
		If dimColl.Count <= 0 Then
			Return returnString
		End If
		returnString &= " : " & dimColl.Count.ToString
		For Each item As Dimension In dimColl
			returnString &= vbCrLf
			returnString &= "       " & item.Name
		Next
		Return returnString
	End Function
	''' <summary>
	''' Returns the first dimension, in collection order, whose unique name appears anywhere in the
	''' string, ignoring case. The name keeps the dimension's own casing, so
	''' "[product].[category].&amp;[4]" returns "[Product]". Null or empty input, or a cube with no
	''' dimensions, gives "".
	''' </summary>
	Public Function GetDimensionUniqueNameFromString(MyCheckString As String) As String
		Dim returnString = ""
		If (MyCheckString Is Nothing) Then Return returnString
		If (MyCheckString = "") Then Return returnString
		If (Me.Dimensions Is Nothing) Then Return returnString
		If (Me.Dimensions.Count <= 0) Then Return returnString
		For i = 0 To (Me.Dimensions.Count - 1)
			If (MyCheckString.ToUpper.Contains(Me.Dimensions(i).UniqueName.ToUpper)) Then
				returnString = Me.Dimensions(i).UniqueName
				Exit For
			End If
		Next
		Return returnString
	End Function
#End Region

End Class
