' Represents a named group of measures attached to a dimension level and keeps its measure list in
' step with the client's registered-measure store. The hierarchy, dimension, cube, database,
' server and client properties are all read through the level given to the constructor. Measures
' enter the list in two ways: the friend loaders copy cube or registered measures silently, while
' the public add, create, edit and remove methods check names without regard to case, show message
' boxes and call the registered client before changing the list. The short tooltip is cached and
' rebuilt whenever the main form's language differs from the language the group last used.
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants

Public Class CPMeasureGroup
    Inherits BaseOlapElement
    Implements IHierarchy
    Implements ILocalization

#Region " Global variables "
    ''' <summary>
    ''' Level this group hangs off. The hierarchy, dimension, cube, database, server and client
    ''' properties all dereference it, so they throw if it is Nothing.
    ''' </summary>
    Private mvarLevel As Level
    ''' <summary>
    ''' Created in the constructor, and rebuilt by the Measures property if it is ever Nothing. The
    ''' loaders and add methods read this field directly for their duplicate checks but add through
    ''' the property.
    ''' </summary>
    Private mvarMeasures As Measures
    Private mvarMeasureGroupType As MeasureGroupEnum
    ''' <summary>
    ''' Stays Nothing until the MeasureDisplayFolders property is first read.
    ''' </summary>
    Private mvarMeasureDisplayFolders As MeasureDisplayFolders
    ''' <summary>
    ''' New groups count as included until told otherwise.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    ''' <summary>
    ''' Language the cached short tooltip was built for. It starts as English, so an English request
    ''' on a new group changes nothing.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    ''' <summary>
    ''' Culture matching SelectedLanguage. It stays Nothing until the language first changes;
    ''' ShortTooltip then pushes it into the localization resources.
    ''' </summary>
    Private mvarCulture As System.Globalization.CultureInfo
#End Region

    'Create initialization for use.
    Public Sub New(ByRef MyLevel As Level, Optional ByVal MyMeasureGroupType As MeasureGroupEnum = MeasureGroupEnum.DefaultGroup)
        ' The measure list is created here, empty and owned by this group. The group type defaults
        ' to DefaultGroup when omitted.
        mvarLevel = MyLevel
        mvarMeasureGroupType = MyMeasureGroupType
        mvarMeasures = New Measures(Me)
    End Sub


#Region " Public methods "
    Public Function Clone(ByRef MyGroup As CPMeasureGroup) As CPMeasureGroup
        ' Copies only the level, group type, unique name, inclusion flag, name, caption and
        ' display type. The clone gets its own empty measure list from the constructor. The source
        ' is the argument, not Me, so any instance can be used to make the copy.
        Clone = New CPMeasureGroup(MyGroup.Level, MyGroup.MeasureGroupType)
        Clone.UniqueName = MyGroup.UniqueName
        Clone.IsIncluded = MyGroup.IsIncluded
        Clone.Name = MyGroup.Name
        Clone.Caption = MyGroup.Caption
        Clone.DisplayType = MyGroup.DisplayType
    End Function
#End Region


#Region " Public properties "
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property

    Public ReadOnly Property MeasureDisplayFolders() As MeasureDisplayFolders
        Get
            ' Created on first read and kept for later reads.
            If (mvarMeasureDisplayFolders Is Nothing) Then
                mvarMeasureDisplayFolders = New MeasureDisplayFolders(Me)
            End If
            Return mvarMeasureDisplayFolders
        End Get
    End Property

    Public ReadOnly Property Measures() As Measures
        Get
            If (mvarMeasures Is Nothing) Then
                mvarMeasures = New Measures(Me)
            End If
            Return mvarMeasures
        End Get
    End Property

    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property
    ''' <summary>
    ''' The inherited member's name is used as spelled, and the value comes from the level.
    ''' </summary>
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
        Get
            Return mvarLevel.Heirarchy
        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarLevel.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarLevel.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarLevel.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarLevel.Client
        End Get
    End Property

    Public ReadOnly Property MeasureGroupType() As MeasureGroupEnum
        Get
            Return mvarMeasureGroupType
        End Get
    End Property

    Public Overrides Property UniqueName() As String
        Get
            ' Stored in the field inherited from BaseOlapElement.
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property

    'Measures without a display folder.
    Public ReadOnly Property MeasuresNoDisplayFolder() As Measures
        Get
            ' A new collection owned by this group is built on every read. Only measures whose
            ' DisplayFolder equals the empty string are copied into it, and with no measures the
            ' empty collection is returned at once.
            Dim MyList As Measures = New Measures(Me), MyItem As Measure
            If Measures.Count <= 0 Then Return MyList 'Empty list.

            For Each MyItem In Measures
                If MyItem.DisplayFolder.Equals(String.Empty) Then MyList.Add(MyItem)
            Next
            Return MyList
        End Get
    End Property
#End Region

    'Adding registered measures only.
    Friend Sub AddMeasure(ByRef MyItem As RegisteredMeasure)
        ' Loads a registered measure without registering it again and without any message. Every
        ' rejection ends silently with nothing added: no client, no name, an empty name or a
        ' duplicate name. Every exception does the same.
        Dim MyMeasure As Measure = Nothing
        Try
            If Client Is Nothing Then Exit Sub
            If MyItem Is Nothing Then Exit Sub
            If MyItem.Name Is Nothing Then Exit Sub
            If MyItem.Name.Equals(String.Empty) Then Exit Sub

            If mvarMeasures.Count > 0 Then
                For Each MyMeasure In mvarMeasures
                    ' Names are compared through ToUpper, so "profit" counts as a duplicate of
                    ' "Profit".
                    If MyMeasure.Name.ToUpper.Equals(MyItem.Name.ToUpper) Then Exit Sub 'Measure already defined.
                Next
            End If

            'Check if measure is default.
            MyMeasure = Nothing
            ' Only the Server and UserDefined scopes add anything; any other scope falls through
            ' the Select with nothing added.
            Select Case MyItem.Scope
                Case MeasureScopeEnum.Server
                    Try
                        'Default measures that are not register measures, cube default measures.
                        Dim MyLevelDefaultGroup As CPMeasureGroup = Nothing
                        Dim MyItemInGroup As Measure = Nothing

                        ' A server-scoped entry only names a cube measure. Its definition is taken
                        ' from the measure of the same name in the level's group keyed "Default
                        ' Group", and the method exits if that group or measure cannot be found.
                        If Not Me.Level Is Nothing Then
                            If Not Me.Level.DefaultMeasureGroups Is Nothing Then
                                If Me.Level.DefaultMeasureGroups.Count > 0 Then
                                    MyLevelDefaultGroup = Me.Level.DefaultMeasureGroups("Default Group")
                                End If
                            End If
                        End If

                        If Not MyLevelDefaultGroup Is Nothing Then
                            If MyLevelDefaultGroup.Measures.Count > 0 Then MyItemInGroup = MyLevelDefaultGroup.Measures(MyItem.Name)
                        End If

                        If MyItemInGroup Is Nothing Then Exit Sub 'This measure doesn't exist.
                        ' The copy keeps the cube measure's own scope, unique name and member
                        ' data; only the name comes from the registered entry.
                        MyMeasure = New Measure(Me, MyItemInGroup.MeasureScope)
                        MyMeasure.OlapType = OlapType.Measure
                        MyMeasure.Name = MyItem.Name
                        MyMeasure.UniqueName = MyItemInGroup.UniqueName
                        MyMeasure.MemberCaption = MyItemInGroup.MemberCaption
                        MyMeasure.MemberChildrenCardinality = MyItemInGroup.MemberChildrenCardinality
                        MyMeasure.MemberDefault = MyItemInGroup.MemberDefault
                        MyMeasure.MemberExpression = MyItemInGroup.MemberExpression
                        MyMeasure.MemberKey = MyItemInGroup.MemberKey
                        MyMeasure.MemberIsPlaceholder = MyItemInGroup.MemberIsPlaceholder
                        MyMeasure.MemberIsData = MyItemInGroup.MemberIsData
                        MyMeasure.Description = MyItemInGroup.Description

                        If Not MyMeasure Is Nothing Then Me.Measures.Add(MyMeasure)

                    Catch ex As Exception

                    Finally
                    End Try
                Case MeasureScopeEnum.UserDefined
                    Try
                        ' User-defined entries are built from the registered data. The unique name
                        ' wraps the name in the Measures dimension, so "Margin" becomes
                        ' "[Measures].[Margin]", and the registered MDX becomes the member
                        ' expression.
                        MyMeasure = New Measure(Me, MeasureScopeEnum.UserDefined)
                        MyMeasure.OlapType = OlapType.Measure
                        MyMeasure.Name = MyItem.Name
                        MyMeasure.UniqueName = "[Measures].[" & MyItem.Name & "]"
                        MyMeasure.MemberCaption = MyItem.Name
                        MyMeasure.MemberChildrenCardinality = 0
                        MyMeasure.MemberDefault = False
                        MyMeasure.MemberExpression = MyItem.MdxCommand
                        MyMeasure.MemberKey = String.Empty
                        MyMeasure.MemberIsPlaceholder = False
                        MyMeasure.MemberIsData = False
                        MyMeasure.FormatString = MyItem.FormatString
                        MyMeasure.SolveOrder = MyItem.SolveOrder

                        If Not MyMeasure Is Nothing Then Me.Measures.Add(MyMeasure)
                    Catch ex As Exception

                    Finally
                    End Try
            End Select
        Catch ex As Exception

        End Try
    End Sub

    'Adding registered measures only.
    Friend Sub AddMeasureToMeasureGroup(ByRef MyItem As Measure)
        ' Copies an existing Measure into this group. Unlike AddMeasure, it does not look at the
        ' client and registers nothing. Duplicate names (ignoring case) and all exceptions are
        ' skipped silently.
        Try
            Dim MyMeasure As Measure = Nothing
            If MyItem Is Nothing Then Exit Sub
            If MyItem.Name Is Nothing Then Exit Sub
            If MyItem.Name.Equals(String.Empty) Then Exit Sub

            If mvarMeasures.Count > 0 Then
                For Each MyMeasure In mvarMeasures
                    If MyMeasure.Name.ToUpper.Equals(MyItem.Name.ToUpper) Then Exit Sub 'Measure already defined.
                Next
            End If

            MyMeasure = New Measure(Me, MyItem.MeasureScope)
            MyMeasure.OlapType = OlapType.Measure
            MyMeasure.Name = MyItem.Name
            MyMeasure.UniqueName = MyItem.UniqueName
            MyMeasure.MemberCaption = MyItem.MemberCaption
            MyMeasure.MemberChildrenCardinality = MyItem.MemberChildrenCardinality
            MyMeasure.MemberDefault = MyItem.MemberDefault
            MyMeasure.MemberExpression = MyItem.MemberExpression
            MyMeasure.MemberKey = MyItem.MemberKey
            MyMeasure.MemberIsPlaceholder = MyItem.MemberIsPlaceholder
            MyMeasure.MemberIsData = MyItem.MemberIsData
            MyMeasure.Description = MyItem.Description

            ' Display folder and format string are copied only when the server reached through the
            ' level is of type MSOLAPServer_2005. For any other server type, the copy keeps the
            ' Measure defaults for both.
            If Me.Server.ServerType = OlapServerType.MSOLAPServer_2005 Then
                ' A Nothing folder is not copied, so the new measure keeps its default.
                If Not MyItem.DisplayFolder Is Nothing Then
                    MyMeasure.DisplayFolder = MyItem.DisplayFolder
                End If
                MyMeasure.FormatString = MyItem.FormatString
            End If
            Me.Measures.Add(MyMeasure)
        Catch ex As Exception

        End Try
    End Sub

#Region " Global functions to Add/Edit/Remove measure "

    ''' <summary>
    ''' Adds a measure for the user. A duplicate name shows a message box and returns Nothing. The
    ''' result is a new copy, not the argument, so callers must keep the returned object.
    ''' </summary>
    Public Function AddMeasure(ByRef MyItem As Measure) As Measure
        Dim MyMeasure As Measure
        Try
            MyMeasure = Nothing
            If Client Is Nothing Then Return Nothing
            If MyItem Is Nothing Then Return Nothing
            If MyItem.Name Is Nothing Then Return Nothing
            If MyItem.Name.Equals(String.Empty) Then Return Nothing

            If mvarMeasures.Count > 0 Then
                For Each MyMeasure In mvarMeasures
                    If MyMeasure.Name.ToUpper.Equals(MyItem.Name.ToUpper) Then
                        MessageBox.Show("Measure by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return Nothing
                    End If
                Next
            End If

            MyMeasure = New Measure(Me, MyItem.MeasureScope)
            MyMeasure.OlapType = OlapType.Measure
            MyMeasure.Name = MyItem.Name
            MyMeasure.UniqueName = MyItem.UniqueName
            MyMeasure.MemberCaption = MyItem.MemberCaption
            MyMeasure.MemberChildrenCardinality = MyItem.MemberChildrenCardinality
            MyMeasure.MemberDefault = MyItem.MemberDefault
            MyMeasure.MemberExpression = MyItem.MemberExpression
            MyMeasure.MemberKey = MyItem.MemberKey
            MyMeasure.MemberIsPlaceholder = MyItem.MemberIsPlaceholder
            MyMeasure.MemberIsData = MyItem.MemberIsData

            ' Registration comes before the list changes. If the registered client refuses, the
            ' group stays as it was and Nothing is returned.
            If Client.RegisteredClient.RegisteredMeasure(MyMeasure) Then
                Me.Measures.Add(MyMeasure)
                Return MyMeasure
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Exceptions are shown to the user, and the method then falls through to return
            ' Nothing.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
        Return Nothing
    End Function

    'Remove measure from registered measures and cube, detach from measure group.
    Public Function RemoveMeasure(ByRef MyItem As Measure) As Boolean
        ' The measure is unregistered first, and the group list is touched only if that succeeds.
        ' The result reflects the unregister call alone, so True comes back even when no measure
        ' of that name was in this group.
        Try
            If Client Is Nothing Then Return False
            If Client.RegisteredClient Is Nothing Then Return False

            'Unregister the measure.
            If Client.RegisteredClient.UnRegisteredMeasure(MyItem) Then
                'Delete measure from cube.
                If Me.Measures.Count > 0 Then
                    Dim iIndex As Integer, nNotFound As Boolean = False
                    ' Matches by name ignoring case rather than by reference, so a copy with an
                    ' equal name is removed. Exit For keeps iIndex on the match; without it, the
                    ' loop would leave iIndex at Count, past the last entry.
                    For iIndex = 0 To mvarMeasures.Count - 1
                        If mvarMeasures(iIndex).Name.ToUpper.Equals(MyItem.Name.ToUpper) Then
                            nNotFound = True
                            Exit For
                        End If
                    Next
                    ' Only the first entry with that name is removed; nNotFound is True here
                    ' exactly when a match was found.
                    If nNotFound Then mvarMeasures.Remove(mvarMeasures(iIndex))
                End If
                Return True

            Else
                Return False
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function


    'CreateMeasure
    Public Function CreateMeasure(ByVal MyMeasureName As String, ByVal MyMdxCommand As String, Optional ByVal MyFormatString As String = "", Optional ByVal MySolveOrder As String = "", _
                                  Optional ByVal DoIHaveToSave As Boolean = True) As Measure
        ' Builds a user-defined measure from a name and MDX, both of which must be non-empty. With
        ' DoIHaveToSave False, every duplicate check and the registration are skipped, and a
        ' measure that is in neither the registry nor this list is returned.
        Dim MyMeasure As Measure = Nothing
        Try
            If Client Is Nothing Then Return Nothing
            If MyMeasureName Is Nothing Then Return Nothing
            If MyMeasureName.Equals(String.Empty) Then Return Nothing
            If MyMdxCommand Is Nothing Then Return Nothing
            If MyMdxCommand.Equals(String.Empty) Then Return Nothing

            If mvarMeasures.Count > 0 AndAlso DoIHaveToSave Then
                For Each MyMeasure In mvarMeasures
                    If MyMeasure.Name.ToUpper.Equals(MyMeasureName.ToUpper) Then
                        MessageBox.Show("Measure by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return Nothing
                    End If
                Next
            End If

            ' A failure while reading the level's default group is swallowed here, so creation
            ' goes on without the check against cube measures.
            Try
                'Try to find same name measure in the level's default measure group.
                Dim MyLevelDefaultGroup As CPMeasureGroup = Nothing

                If Not Me.Level Is Nothing Then
                    If Not Me.Level.DefaultMeasureGroups Is Nothing Then
                        If Me.Level.DefaultMeasureGroups.Count > 0 Then
                            ' The check against cube measures looks in the level's group keyed
                            ' "Default Group". A clash with a cube measure is therefore refused
                            ' even when this group is a user-defined one.
                            MyLevelDefaultGroup = Me.Level.DefaultMeasureGroups("Default Group")
                        End If
                    End If
                End If

                If Not MyLevelDefaultGroup Is Nothing Then
                    If MyLevelDefaultGroup.Measures.Count > 0 AndAlso DoIHaveToSave Then
                        For Each MyMeasure In MyLevelDefaultGroup.Measures
                            If MyMeasure.Name.ToUpper.Equals(MyMeasureName.ToUpper) Then
                                MessageBox.Show("Measure by this name already defined in the cube.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return Nothing
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception

            End Try

            MyMeasure = New Measure(Me, MeasureScopeEnum.UserDefined)
            MyMeasure.OlapType = OlapType.Measure
            MyMeasure.Name = MyMeasureName
            ' The name is wrapped as given, so "Net Sales" becomes "[Measures].[Net Sales]".
            MyMeasure.UniqueName = "[Measures].[" & MyMeasureName & "]"
            MyMeasure.MemberCaption = MyMeasureName
            MyMeasure.MemberChildrenCardinality = 0
            MyMeasure.MemberDefault = False
            MyMeasure.MemberExpression = MyMdxCommand
            MyMeasure.MemberKey = String.Empty
            MyMeasure.MemberIsPlaceholder = False
            MyMeasure.MemberIsData = False
            MyMeasure.FormatString = MyFormatString
            MyMeasure.SolveOrder = MySolveOrder

            'Register and add the measure only when saving is requested.
            If DoIHaveToSave Then
                ' When saving, the measure is added to this group and returned whether or not the
                ' registered client accepted it. The Else branch differs only in its Nothing
                ' checks, which a just-created measure and Me always pass.
                If Client.RegisteredClient.RegisteredMeasure(MyMeasure) Then
                    Me.Measures.Add(MyMeasure)
                    Return MyMeasure
                Else
                    If MyMeasure Is Nothing OrElse Me Is Nothing Then Return Nothing
                    Me.Measures.Add(MyMeasure)
                    Return MyMeasure
                End If
            Else
                Return MyMeasure 'Not registered measure
            End If
        Catch ex As Exception
            ' Exceptions are shown to the user, and the method then returns Nothing.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
        Return Nothing
    End Function

    Public Function IfMeasureExist(ByVal MyMeasureName As String, Optional ByVal MyMdxCommand As String = "", _
                                   Optional ByVal MyFormatString As String = "", Optional ByVal MySolveOrder As String = "") As Boolean
        ' Returns True when the name is free in this group. Returns False when the name is taken
        ' or when the name or MDX is empty, so True means the name may be used. Only this group's
        ' list is searched, not the level's default group, and a clash shows a message box. An
        ' exception also yields True.
        Dim MyMeasure As Measure = Nothing
        Try
            If MyMeasureName Is Nothing Then Return False
            If MyMeasureName.Equals(String.Empty) Then Return False
            If MyMdxCommand Is Nothing Then Return False
            If MyMdxCommand.Equals(String.Empty) Then Return False

            If mvarMeasures.Count > 0 Then
                For Each MyMeasure In mvarMeasures
                    If MyMeasure.Name.ToUpper.Equals(MyMeasureName.ToUpper) Then
                        MessageBox.Show("Measure by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False  'Same measure name check.
                    End If
                Next
            End If

            Return True
        Catch ex As Exception

        End Try
        Return True  'This shouldn't happen.
    End Function

    Public Function EditMeasure(ByRef MyItem As Measure, ByVal MyMeasureName As String, ByVal MyMdxCommand As String, Optional ByVal MyFormatString As String = "", Optional ByVal MySolveOrder As String = "") As Boolean
        ' Renames or redefines a measure in place. The clash checks against this group and the
        ' level's default group run only when the new name differs from the current one ignoring
        ' case. Changing only the MDX, or only the casing as in "sales" to "Sales", skips them, so
        ' the measure is never reported as clashing with itself.
        Dim MyMeasure As Measure = Nothing
        Try
            If Client Is Nothing Then Return False
            If MyMeasureName Is Nothing Then Return False
            If MyMeasureName.Equals(String.Empty) Then Return False
            If MyMdxCommand Is Nothing Then Return False
            If MyMdxCommand.Equals(String.Empty) Then Return False

            If Not MyItem.Name.ToUpper.Equals(MyMeasureName.ToUpper) Then
                If mvarMeasures.Count > 0 Then
                    For Each MyMeasure In mvarMeasures
                        If MyMeasure.Name.ToUpper.Equals(MyMeasureName.ToUpper) Then
                            MessageBox.Show("Measure by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False  'Same measure name check.
                        End If
                    Next
                End If

                Try
                    'Try to find same name measure in the level's default measure group.
                    Dim MyLevelDefaultGroup As CPMeasureGroup = Nothing

                    If Not Me.Level Is Nothing Then
                        If Not Me.Level.DefaultMeasureGroups Is Nothing Then
                            If Me.Level.DefaultMeasureGroups.Count > 0 Then
                                MyLevelDefaultGroup = Me.Level.DefaultMeasureGroups("Default Group")
                            End If
                        End If
                    End If

                    If Not MyLevelDefaultGroup Is Nothing Then
                        If MyLevelDefaultGroup.Measures.Count > 0 Then
                            For Each MyMeasure In MyLevelDefaultGroup.Measures
                                If MyMeasure.Name.ToUpper.Equals(MyMeasureName.ToUpper) Then
                                    MessageBox.Show("Measure by this name already defined in the cube.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return False
                                End If
                            Next
                        End If
                    End If

                Catch ex As Exception

                End Try
            End If

            ' The registered client is updated first, and only if it succeeds are the measure's
            ' own fields rewritten. The unique name is rebuilt from the new name, and ResetToolTip
            ' is called after the fields change.
            If Client.RegisteredClient.EditMeasure(MyItem, MyMeasureName, MyMdxCommand, MyFormatString, MySolveOrder) Then
                MyItem.Name = MyMeasureName
                MyItem.UniqueName = "[Measures].[" & MyMeasureName & "]"
                MyItem.MemberCaption = MyMeasureName
                MyItem.MemberExpression = MyMdxCommand
                MyItem.FormatString = MyFormatString
                MyItem.SolveOrder = MySolveOrder
                MyItem.ResetToolTip()

                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try
        ' Reached only after an exception, which is swallowed.
        Return False
    End Function
#End Region

#Region " Localization algorithms for messages, tooltips, ... "
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub

    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)
            ' Nothing happens unless the language actually changes. Setting English on a group
            ' that has never changed language therefore leaves the culture Nothing.
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value

                ' On the first change, a culture is set before the Select, so a language with no
                ' case below still leaves a culture in place.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                ' Croatian, French, German and Spanish map to the hr-HR, fr-FR, de-DE and es-ES
                ' cultures. English uses the same culture name as the first-time default above.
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
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' The language is read by reflection from the SelectedLanguage property of the open
            ' form named "FormMain". If that form or property is missing, the exception is
            ' swallowed and the cached tooltip is used unchanged.
            Try
                Dim MyForm As Form = Application.OpenForms("FormMain")
                Dim MyProp As System.Reflection.PropertyInfo
                MyProp = MyForm.GetType().GetProperty("SelectedLanguage")
                Dim MyObj As Object = MyProp.GetValue(MyForm, Nothing)
                Dim MyLang As LanguageEnum = CType(MyObj, LanguageEnum)

                If MyLang <> SelectedLanguage Then
                    ' Setting SelectedLanguage refreshes mvarCulture, which then becomes the
                    ' culture of the shared localization resources, so every later lookup through
                    ' them uses it. The cache is cleared to force the rebuild below in the new
                    ' language.
                    SelectedLanguage = MyLang

                    'Reload action
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception

            End Try

            ' Built once and cached until a language change clears it. It holds a line with the
            ' group name, a line with the dimension name (both labelled with Z00001_NAME) and a
            ' type line reading Default or User; any other group type gets no type line.
            If mvarShortTooltip.Equals(String.Empty) Then
                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbNewLine
                mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Dimension.Name & vbNewLine

                Select Case mvarMeasureGroupType
                    Case MeasureGroupEnum.DefaultGroup
                        mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & ": " & "Default"
                    Case MeasureGroupEnum.UserDefinedGroup
                        mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & ": " & "User"
                End Select
            End If
            Return mvarShortTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            ' Returns the long tooltip exactly as held in the inherited field; nothing is built
            ' here.
            If mvarLongTooltip.Equals(String.Empty) Then
            End If
            Return mvarLongTooltip
        End Get
    End Property
#End Region

End Class
