' Handles the query designer's requests to import locally stored calculated sets, measures,
' members and named sets into the object it passes in. One override first checks the product
' edition. It then branches on the requested kind. Each branch checks the exact runtime type of
' the incoming object and makes sure the relevant catalog folder is configured, offering to
' configure it when it is empty. It then resolves the kind-specific directory and hands the typed
' object and absolute path to an import method. The result goes back to the caller only through
' the ByRef MyData2 parameter, so any early exit leaves that argument as the caller supplied it.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports System.ComponentModel
#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements GarroTix.Utility.Documents.ISavableDocument

#Region " QueryDesignerDimensionSource Methods (Overriden) "

#Region " OnPropertyImportLocal "

    ''' <summary>
    ''' MyProperty picks one of eight import kinds. MyData1 carries the target object, and MyData2
    ''' receives the import result. Because MyData2 is ByRef, assigning it is the only way a result
    ''' reaches the caller. A MyProperty value matched by no Case falls through the Select and does
    ''' nothing. The four plain kinds read the catalog settings, and the four Master kinds read the
    ''' master catalog settings. The two groups are otherwise step for step the same.
    ''' </summary>
    Protected Overrides Sub OnPropertyImportLocal(ByVal MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource.PropertyImportLocal, ByRef MyData1 As Object, ByRef MyData2 As Object)
        ' The edition check runs before any argument check, so a Lite edition shows the
        ' restriction message even when MyData1 is Nothing or of the wrong type.
        If FormMain.MainForm.ProductEdition = Global.GarroTix.Common.Licensing.License.ProductLevelEnum.CubePlayerLite Then
            FormMain.MainForm.EditionRestrictionMessasge("Import")
            Exit Sub
        End If
        ' Every Case follows the same order: null check, exact type check, catalog folder check
        ' with an optional prompt, kind-specific directory check, then import. A change to one
        ' branch usually has to be repeated in the other seven.
        Select Case MyProperty
            Case QueryDesignerDimensionSource.PropertyImportLocal.LocalSetsInfo
                ' This check must come before the GetType call on the next line, which would throw
                ' on Nothing. Both checks sit outside the Try, so an exception there would not be
                ' caught by the Catch below.
                If MyData1 Is Nothing Then Exit Sub
                ' Using "GetType Is GetType" demands the exact type, so an instance of a class
                ' derived from Heirarchy is rejected here. That exit is silent: no message is
                ' shown and MyData2 is not set.
                If MyData1.GetType Is GetType(Heirarchy) = False Then Exit Sub
                Try
                    ' Exit Try jumps past End Try and out of the Select, ending the sub with
                    ' MyData2 untouched. Any exception inside this block is reported and also
                    ' leaves MyData2 untouched.
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    ' A CatalogFolder of Nothing ends the import silently with no prompt. Only an
                    ' empty string leads to the configuration question below. For example, Nothing
                    ' gives no dialog, while "" gives the Yes/No dialog.
                    If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then
                        ' Answering No abandons the import. Answering Yes falls through to the
                        ' configuration menu handler on the next line.
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        ' The menu handler is called directly with a Nothing sender and
                        ' EventArgs.Empty. The checks after it read CPConfiguration again from
                        ' FormMain.MainForm instead of reusing earlier values, so whatever the
                        ' handler left behind is what gets tested.
                        FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        ' If the user cancels or clears the folder in the configuration step, one
                        ' of these re-checks ends the import quietly without asking a second time.
                        If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    ' CatalogFolder only acts as a gate here. The directory actually passed to the
                    ' import is CataLogLocalSets, which is checked on its own. Unlike the catalog
                    ' folder, an empty value here exits with no prompt.
                    If FormMain.MainForm.CPConfiguration.CataLogLocalSets Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CataLogLocalSets.Equals(String.Empty) = True Then Exit Try
                    ' A relative path is resolved against the current working directory, and
                    ' FullName passes the absolute form on. A path the framework cannot parse
                    ' throws and lands in the Catch.
                    Dim MyLocalSetsPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogLocalSets)
                    ' A directory that does not exist, including a path that names a file, ends
                    ' the import with no message to the user.
                    If MyLocalSetsPath.Exists = False Then Exit Try
                    ' The import method gets the hierarchy cast to its exact type and the absolute
                    ' directory path. MyData2 is assigned only if the method returns normally; if
                    ' it throws, the Catch runs and MyData2 keeps the caller's value.
                    MyData2 = ImportLocalCalculatedSet(CType(MyData1, Heirarchy), MyLocalSetsPath.FullName)
                Catch ex As Exception
                    ' The exception is shown and then swallowed. The caller gets no rethrow and no
                    ' flag, so a failure here looks the same to it as any of the silent exits
                    ' above: MyData2 is unchanged.
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The measures kind expects a CPMeasureGroup instead of a Heirarchy and reads its
            ' directory from CataLogMeasures. The catalog folder gate and prompt are the same as
            ' in the sets branch.
            Case QueryDesignerDimensionSource.PropertyImportLocal.LocalMeasuresInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(CPMeasureGroup) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    If FormMain.MainForm.CPConfiguration.CataLogMeasures Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CataLogMeasures.Equals(String.Empty) = True Then Exit Try
                    ' The same DirectoryInfo rules as the sets branch apply here. A relative
                    ' CataLogMeasures resolves against the current working directory, and a path
                    ' that cannot be parsed throws into the Catch below.
                    Dim MyMeasuresPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogMeasures)
                    If MyMeasuresPath.Exists = False Then Exit Try
                    ' ImportLocalCalculatedMeasure receives the measure group and the resolved
                    ' measures directory. Its return value becomes the caller's MyData2.
                    MyData2 = ImportLocalCalculatedMeasure(CType(MyData1, CPMeasureGroup), MyMeasuresPath.FullName)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The members kind takes the same Heirarchy type as the sets kind. The two are told
            ' apart only by MyProperty, which selects CataLogMembers and
            ' ImportLocalCalculatedMember instead of the sets folder and method.
            Case QueryDesignerDimensionSource.PropertyImportLocal.LocalMembersInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(Heirarchy) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    If FormMain.MainForm.CPConfiguration.CataLogMembers Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CataLogMembers.Equals(String.Empty) = True Then Exit Try
                    ' The members folder is checked apart from the sets folder, so either can be
                    ' missing while the other still imports.
                    Dim MyMembersPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogMembers)
                    If MyMembersPath.Exists = False Then Exit Try
                    ' A successful member import replaces MyData2. Every guard above leaves it
                    ' untouched.
                    MyData2 = ImportLocalCalculatedMember(CType(MyData1, Heirarchy), MyMembersPath.FullName)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The named sets kind requires an exact NamedSetGroup. Its files come from
            ' CataLogNamedSets.
            Case QueryDesignerDimensionSource.PropertyImportLocal.LocalNamedSetsInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(NamedSetGroup) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    If FormMain.MainForm.CPConfiguration.CataLogNamedSets Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.CataLogNamedSets.Equals(String.Empty) = True Then Exit Try
                    Dim MyNamedSetsPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogNamedSets)
                    If MyNamedSetsPath.Exists = False Then Exit Try
                    ' ImportLocalNamedSet receives the named set group and the absolute named sets
                    ' directory.
                    MyData2 = ImportLocalNamedSet(CType(MyData1, NamedSetGroup), MyNamedSetsPath.FullName)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The Master kinds swap in MasterCatalogFolder as the gate. They use the master
            ' catalog prompt text and call OnMenuConfigMasterCatalogFolder to configure it. Local
            ' and master set imports call the same ImportLocalCalculatedSet and differ only in the
            ' directory they pass.
            Case QueryDesignerDimensionSource.PropertyImportLocal.MasterLocalSetsInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(Heirarchy) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Master Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then
                        ' A No answer abandons the master import. It does not fall back to the
                        ' ordinary catalog folder.
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_MASTER_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        ' As in the plain branches, the configuration is read again after this
                        ' handler, so the master folder it leaves behind decides whether the
                        ' import goes on.
                        FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Master Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    ' MasterCataLogLocalSets is read from the same configuration object as the
                    ' ordinary catalog settings, but from its own property. It gets the same
                    ' Nothing, empty and existence checks.
                    If FormMain.MainForm.CPConfiguration.MasterCataLogLocalSets Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCataLogLocalSets.Equals(String.Empty) = True Then Exit Try
                    Dim MyLocalSetsPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogLocalSets)
                    If MyLocalSetsPath.Exists = False Then Exit Try
                    ' This is the same import call as the plain sets branch, now pointed at the
                    ' master local sets directory.
                    MyData2 = ImportLocalCalculatedSet(CType(MyData1, Heirarchy), MyLocalSetsPath.FullName)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The master measures branch mirrors the plain measures branch, using the master
            ' catalog folder gate and MasterCataLogMeasures.
            Case QueryDesignerDimensionSource.PropertyImportLocal.MasterLocalMeasuresInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(CPMeasureGroup) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Mater Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_MASTER_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Master Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    If FormMain.MainForm.CPConfiguration.MasterCataLogMeasures Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCataLogMeasures.Equals(String.Empty) = True Then Exit Try
                    Dim MyMeasuresPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogMeasures)
                    If MyMeasuresPath.Exists = False Then Exit Try
                    ' ImportLocalCalculatedMeasure is shared with the plain measures branch. Only
                    ' the directory argument differs.
                    MyData2 = ImportLocalCalculatedMeasure(CType(MyData1, CPMeasureGroup), MyMeasuresPath.FullName)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The master members branch again accepts an exact Heirarchy and tells itself apart
            ' from master sets by MyProperty alone.
            Case QueryDesignerDimensionSource.PropertyImportLocal.MasterLocalMembersInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(Heirarchy) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Master Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_MASTER_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Master Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    If FormMain.MainForm.CPConfiguration.MasterCataLogMembers Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCataLogMembers.Equals(String.Empty) = True Then Exit Try
                    Dim MyMembersPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogMembers)
                    If MyMembersPath.Exists = False Then Exit Try
                    ' A successful import of master members sets MyData2. An error is caught below
                    ' and shown without being rethrown.
                    MyData2 = ImportLocalCalculatedMember(CType(MyData1, Heirarchy), MyMembersPath.FullName)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            ' The master named sets branch requires an exact NamedSetGroup and reads
            ' MasterCataLogNamedSets after the master folder gate.
            Case QueryDesignerDimensionSource.PropertyImportLocal.MasterLocalNamedSetsInfo
                If MyData1 Is Nothing Then Exit Sub
                If MyData1.GetType Is GetType(NamedSetGroup) = False Then Exit Sub
                Try
                    If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                    '#####################################################
                    '##### Missing Master Catalog Folder
                    '#####################################################
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then
                        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00035_MASTER_CATALOG_CONFIG, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Try
                        FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, EventArgs.Empty)
                        If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Try
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Try
                        '#####################################################
                        '##### Missing Master Catalog Folder (Again)
                        '#####################################################
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) = True Then Exit Try
                    End If
                    If FormMain.MainForm.CPConfiguration.MasterCataLogNamedSets Is Nothing Then Exit Try
                    If FormMain.MainForm.CPConfiguration.MasterCataLogNamedSets.Equals(String.Empty) = True Then Exit Try
                    Dim MyNamedSetsPath As New IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogNamedSets)
                    If MyNamedSetsPath.Exists = False Then Exit Try
                    ' ImportLocalNamedSet is shared with the plain named sets branch. The result
                    ' is handed back through the ByRef MyData2.
                    MyData2 = ImportLocalNamedSet(CType(MyData1, NamedSetGroup), MyNamedSetsPath.FullName)
                Catch ex As Exception
                    ' This is the last branch's error report. As in every other branch, the user
                    ' sees the exception message and the sub then ends with MyData2 unchanged.
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
        End Select
    End Sub

#End Region

#End Region

End Class
End Namespace
