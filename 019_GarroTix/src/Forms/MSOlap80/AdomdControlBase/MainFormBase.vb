' Turns icon files embedded in the assembly that holds this class into pictures for a ribbon main
' window, either as image lists that other code reads by position or as fresh Icon objects handed
' out one per call. Each Prepare method clears its list, fixes colour depth and size, then adds
' pictures in a fixed sequence, so that sequence is the contract every index-based caller depends
' on. Nothing in this class runs the Prepare methods, so a subclass or caller must run each one
' after construction and before any of that list's indices is read. The same embedded file often
' sits behind several list slots and methods, so renaming or replacing one resource changes all of
' them at once, and the single-icon methods and GetIcon react differently when a name finds
' nothing.
Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Forms.MSOlap80.AdomdControlBase
''' <summary>
''' Base main window on the ComponentOne ribbon form. It owns four image lists: ImageList16 with 210
''' general pictures, ImageList16Olap with 70 cube-object pictures, and ImageList16KPI and
''' ImageList32KPI with 40 KPI pictures each at 16 and 32 pixels. The Prepare methods fill these
''' lists, and their images are picked by position. The single-icon methods load separate copies of
''' the same embedded files. Menus, toolbars, window events and the docking panel are Overridable
''' hooks, empty or returning Nothing here.
''' </summary>
Public Class MainFormBase

    ''' <summary>
    ''' Builds the designer components only. The four image lists exist after this but stay empty
    ''' until a Prepare method runs. The Prepare methods depend on the list fields that
    ''' InitializeComponent creates, so they cannot run before this constructor has.
    ''' </summary>
    Public Sub New()
        ' MyBase.New runs the base form's constructor first, so the base form exists before
        ' InitializeComponent adds this class's designer components to it; the image-list fields
        ' are only assigned once that second call returns.
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Loads Olap.Action.ico, the same file as index 43 of ImageList16Olap. Any failure is caught
    ''' and the method returns Nothing, whether the name matches no resource or the data is not a
    ''' valid icon. Callers must allow for Nothing. Each successful call builds a new Icon that this
    ''' class does not keep.
    ''' </summary>
    Public Function GetDrillThroughIcon() As Icon
        ' The whole load sits in one Try, so a missing resource, a stream the Icon constructor
        ' rejects and any other exception all end the same way: the caught exception is discarded
        ' and nothing records which step failed.
        Try
            ' GetExecutingAssembly is called again on every invocation rather than cached; it
            ' names the assembly containing this method, so a subclass compiled into another
            ' assembly still loads this icon from here.
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' For a name with no matching resource, GetManifestResourceStream returns Nothing
            ' rather than throwing; the failure only surfaces on the next line, when the Icon
            ' constructor receives Nothing, and the Catch then turns it into a Nothing result.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Olap.Action.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        ' Reached only when the Try block throws.
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 120 of ImageList16. Failures give Nothing, as in GetDrillThroughIcon.
    ''' </summary>
    Public Function GetCubePlayerIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' This name has no dotted group prefix, unlike most names here. Renaming the embedded
            ' file in any way, letter case included, makes this method return Nothing, while
            ' PrepareIcons would throw at index 120 of ImageList16 instead.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubePlayerIcon.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 102 of ImageList16. Failures give Nothing.
    ''' </summary>
    Public Function GetResultIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' The plural Documents.CubeDocuments.ico is loaded here; the singular
            ' Documents.CubeDocument.ico is a different embedded file, added to ImageList16 at
            ' index 113, and is not what this method returns.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.CubeDocuments.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 131 of ImageList16. Failures give Nothing.
    ''' </summary>
    Public Function GetLayoutIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' Documents.QueryLayout.ico is the only layout picture returned by a single-icon
            ' method; NewLayoutItem.ico at index 135 of ImageList16 is a separate file that no
            ' method here returns on its own.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.QueryLayout.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 6 of ImageList16 and as GetIcon(mdxdesigner), so replacing the resource
    ''' changes all three.
    ''' </summary>
    Public Function GetDesignerIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' If this name stops matching, GetDesignerIcon returns Nothing while
            ' GetIcon(mdxdesigner) throws and PrepareIcons stops at index 6, leaving exactly six
            ' images, 0 to 5, in ImageList16.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.MdxDesigner.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 114 of ImageList16. Failures give Nothing.
    ''' </summary>
    Public Function GetDashboardIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' The capital B in DashBoard is part of the lookup key; a request for
            ' Documents.Dashboard.ico would find nothing and this method would return Nothing.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.DashBoard.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 111 of ImageList16. The plural StaticReports picture below is index 112.
    ''' </summary>
    Public Function GetStaticReportIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' Singular name. Adding a trailing s does not fail but switches silently to the
            ' neighbouring picture at index 112, because both files are embedded.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.StaticReport.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the plural Documents.StaticReports.ico, index 112 of ImageList16, one place after the
    ''' singular picture; any failure yields Nothing, the same pattern as the other single-icon
    ''' methods.
    ''' </summary>
    Public Function GetStaticReportsIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.StaticReports.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 163 of ImageList16 and as GetIcon(abcanalysis).
    ''' </summary>
    Public Function GetABCAnalysisIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' General.ABCAnalysis.ico is not the file GetIcon(simulation) loads; that Case uses
            ' General.ABCSimulation.ico, index 165 of ImageList16, two places after this one at
            ' 163.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.ABCAnalysis.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads CubeScriptArea.ico, the same file as index 69 of ImageList16 and as
    ''' GetIcon(scriptarea).
    ''' </summary>
    Public Function GetMDXEditorIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' Documents.MdxEditor.ico, at index 7 of ImageList16 right after the designer picture,
            ' is a different embedded file from the one named here, so this method and index 7 can
            ' show different pictures.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeScriptArea.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 185 of ImageList16 and as GetIcon(reportreport).
    ''' </summary>
    Public Function GetReportIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' Report.Report.ico is one of five report pictures at 184 to 188 of ImageList16; this
            ' one is 185, directly after Report.DataSource.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Report.Report.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' KPI.ico is also index 189 of ImageList16, index 0 of ImageList16KPI and index 37 of
    ''' ImageList16Olap.
    ''' </summary>
    Public Function GetKPIIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' This is the 16-pixel general KPI file; the 32-pixel KPI list starts with KPI32.ico
            ' instead, which no single-icon method returns.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("KPI.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 156 of ImageList16 and as GetIcon(subtotal).
    ''' </summary>
    Public Function GetSubtotalsIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' The capital T in SubTotals is part of the key, and the same spelling appears in
            ' GetIcon(subtotal) and at index 156 of PrepareIcons, so a rename of the embedded file
            ' has to change all three names together.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Table.SubTotals.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same file as index 39 of ImageList16.
    ''' </summary>
    Public Function GetPrintIcon() As Icon
        Try
            Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' File.Printer.ico is index 39, between File.PageSetup at 38 and File.Configuration at
            ' 40; File.PrinterSetup at 37 and File.PrinterPicture at 148 are other files.
            Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("File.Printer.ico")
            Return New Icon(lStream)
        Catch eIcon As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a GeneralIcons16 value to one embedded icon. Unlike the single-icon methods above,
    ''' nothing here is wrapped in Try, so a name that matches no resource throws to the caller
    ''' instead of returning Nothing. Every call builds a new Icon that this class does not keep, so
    ''' disposing it falls to the caller.
    ''' </summary>
    Public Overridable Function GetIcon(ByVal MyIndex As GeneralIcons16) As Icon
        ' PrepareIcons loads its files directly and never calls GetIcon, so overriding GetIcon
        ' changes the pictures handed out here but leaves every ImageList16 index untouched.
        ' Select Case runs only the first Case whose value equals MyIndex, so if two
        ' GeneralIcons16 names ever shared one value, only the earlier Case would run.
        Select Case MyIndex
            Case GeneralIcons16.datasourceview
                ' Each Case declares its own lAssembly and lStream; a Case body is its own block
                ' scope in VB, so the repeated names never clash and no value carries over from
                ' one Case to another.
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Same file as index 2 of ImageList16. Every Case below follows this pattern: look
                ' up one name, build a new Icon from the stream, and return it at once.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.DataSourceView.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.datasource
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Data.DataSource.ico, index 3 of ImageList16, right after the data source view
                ' picture at 2.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.DataSource.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.solution
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' General.Solution.ico, index 4 of ImageList16.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.Solution.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.repository
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' General.Repository.ico is added to ImageList16 twice, at 5 and 136, so this Case
                ' returns the same picture as either slot.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.Repository.ico")
                Return New Icon(lStream)

            ' Same resource as GetDesignerIcon.
            Case GeneralIcons16.mdxdesigner
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.MdxDesigner.ico")
                Return New Icon(lStream)

            ' repoitemroot further down loads this same Olap.Cube.ico, so both values return the
            ' same picture.
            Case GeneralIcons16.OlapCube
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Olap.Cube.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.dataaddtorows
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' The four dataaddto Cases, in their Case order rows, columns, measures, filter,
                ' return the files at 9, 10, 12 and 11 of ImageList16.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.AddToRows.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.dataaddtocolumns
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.AddToColumns.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.dataaddtomeasures
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.AddToMeasures.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.dataaddtofilter
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.AddToFilter.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.dataaddtomemberproperty
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Data.AddToMemberProperty.ico, index 13 of ImageList16, the last of the add-to
                ' pictures.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.AddToMemberProperty.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.mdxcommand
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Data.MdxCommand.ico sits at 14 of ImageList16 and at 56 of ImageList16Olap, so
                ' this Case matches a slot in both lists but at different indices.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.MdxCommand.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.paramaters
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Documents.Parameters.ico is embedded once but added to ImageList16 twice, at 16
                ' and 103; this Case returns the same picture as both.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.Parameters.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.history
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' General.History.ico, index 17, is a different file from CubeHistoryArea.ico at
                ' 72, which the historyarea Case returns.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.History.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.querysettings
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Data.QuerySettings.ico, index 15 of ImageList16, between the MDX command picture
                ' at 14 and the first parameters copy at 16.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.QuerySettings.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.tabledisplay
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Olap.TableDisplay.ico is index 46; the graphdisplay Case further down returns
                ' Olap.GraphDisplay.ico at 57, so the two display pictures are eleven places apart
                ' in the list.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Olap.TableDisplay.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.newfunction
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Data.Function.ico is index 53 of ImageList16; the separate
                ' Data.Function.Active.ico, at 196 there and at 60 of ImageList16Olap, is never
                ' returned by GetIcon.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Data.Function.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.properties
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Edit.Properties.ico is index 30 of ImageList16 and 44 of ImageList16Olap.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Edit.Properties.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.cubestructure
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' The cube area Cases from cubestructure to memberpropertyarea return files 62 to
                ' 68 of ImageList16, in the same order as they appear here, so cubestructure is 62
                ' and memberpropertyarea is 68.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeStructure.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.rowarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeRowArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.columnarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeColumnArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.filterarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeFilterArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.memberarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeMemberArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.measurearea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeMeasureArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.memberpropertyarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeMemberPropertyArea.ico")
                Return New Icon(lStream)

            ' Same resource as GetMDXEditorIcon.
            Case GeneralIcons16.scriptarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeScriptArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.settingsarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' CubeSettingsArea.ico is index 70. The two settings Cases that follow do not
                ' continue the area run: tablesettings returns index 47 and graphsettings index
                ' 98.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeSettingsArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.tablesettings
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Table.Settings.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.graphsettings
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Graphs.Settings.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.paramaterarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' CubeParamaterArea.ico, index 71, keeps the spelling Paramater of the embedded
                ' file, which differs from Documents.Parameters.ico and must be matched letter for
                ' letter.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeParamaterArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.historyarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' CubeHistoryArea.ico, index 72 of ImageList16.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeHistoryArea.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.documentfilter
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Documents.Filter.ico is index 142 of ImageList16, a different file from
                ' Olap.Filter.ico at 51 and CubeFilterArea.ico at 65.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Documents.Filter.ico")
                Return New Icon(lStream)

            ' Same resource as GetSubtotalsIcon.
            Case GeneralIcons16.subtotal
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Table.SubTotals.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.setfunctionarea
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' CubeSetFunctionArea.ico, index 73, closes the cube area run of ImageList16;
                ' Olap.SetFunction.ico at 161 is a separate file.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("CubeSetFunctionArea.ico")
                Return New Icon(lStream)

            ' Same resource as GetABCAnalysisIcon.
            Case GeneralIcons16.abcanalysis
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.ABCAnalysis.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.localrepository
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' General.LocalRepository.ico is index 164; the New.LocalRepository.ico picture at
                ' 197 is not returned by any Case.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.LocalRepository.ico")
                Return New Icon(lStream)

            Case GeneralIcons16.simulation
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' The simulation value loads General.ABCSimulation.ico, index 165, two places
                ' after the ABC analysis picture at 163.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.ABCSimulation.ico")
                Return New Icon(lStream)
            Case GeneralIcons16.graphdisplay
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Olap.GraphDisplay.ico, index 57 of ImageList16.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Olap.GraphDisplay.ico")
                Return New Icon(lStream)
            Case GeneralIcons16.comment
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' General.Comment.ico, index 166, the last picture before the button group that
                ' starts at 167.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("General.Comment.ico")
                Return New Icon(lStream)
            Case GeneralIcons16.repoitemserver
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Network.Server.ico is index 139 of ImageList16 and 3 of ImageList16Olap;
                ' Report.Server.ico at 187 is a different file.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Network.Server.ico")
                Return New Icon(lStream)
            Case GeneralIcons16.repoitemdatabase
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Olap.Database.ico is index 140 of ImageList16 and 4 of ImageList16Olap.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Olap.Database.ico")
                Return New Icon(lStream)
            ' Shares Olap.Cube.ico with the OlapCube case above.
            Case GeneralIcons16.repoitemroot
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Repository.Root.ico, at 137 of ImageList16, is not what this Case returns; the
                ' result matches slots 8 and 141 of that list instead.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Olap.Cube.ico")
                Return New Icon(lStream)
            ' Same resource as GetReportIcon.
            Case GeneralIcons16.reportreport
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Report.Report.ico")
                Return New Icon(lStream)
            Case GeneralIcons16.editfind
                Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
                ' Edit.Find.ico, index 31 of ImageList16; the neighbouring Edit.Replace.ico at 32
                ' has no Case.
                Dim lStream As System.IO.Stream = lAssembly.GetManifestResourceStream("Edit.Find.ico")
                Return New Icon(lStream)

        End Select


        ' Any GeneralIcons16 value without a Case above ends here with Nothing, so callers must
        ' allow for a missing icon.
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills ImageList16 with 210 pictures, indices 0 to 209. Each step's place in this sequence is
    ''' that image's index, so a new picture at the end moves nothing, while an insertion or removal
    ''' anywhere else shifts every later index by one. There is no Try block: if a name matches no
    ''' embedded resource, GetManifestResourceStream returns Nothing and the Icon constructor
    ''' throws. The method then stops, leaving only the images added before that step.
    ''' </summary>
    Protected Overridable Sub PrepareIcons()

        ' Clearing first makes a repeated call rebuild the list from index 0 instead of appending
        ' another 210 images after the first set.
        ImageList16.Images.Clear()

        ' Depth and size are set again before any image goes in, whatever the designer or a
        ' subclass left there. 32-bit is the ColorDepth that carries a per-pixel alpha channel.
        ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        ' An ImageList holds all its images at one ImageSize, so every index of ImageList16 is
        ' drawn at 16 by 16 whatever sizes the .ico files themselves contain.
        ImageList16.ImageSize = New Size(16, 16)
        ' GetExecutingAssembly returns the assembly that holds this class. Every name below is
        ' looked up there, even when the form is a subclass from another assembly. An override in
        ' another assembly that repeats this pattern would search its own assembly instead.
        ' Manifest resource names are matched case-sensitively and must equal the embedded name
        ' exactly.
        Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
        ' lStream and lIcon are declared once and reassigned at each of the 210 steps, so every
        ' step must open its own stream and build its own Icon before it passes anything on.
        Dim lStream As System.IO.Stream
        Dim lIcon As Icon

        ' FolderClosed is index 0 and FolderOpened is index 1, the same as the first two entries
        ' of ImageList16Olap.
        lStream = lAssembly.GetManifestResourceStream("File.FolderClosed.ico")
        ' If lStream is Nothing, this throws and the method ends with only the earlier indices
        ' filled. For example, a missing File.FolderClosed.ico leaves the list empty, and a
        ' missing File.FolderOpened.ico leaves one image at 0.
        lIcon = New Icon(lStream)
        ' Every step passes ImageList16 here. A step copied from another Prepare method must have
        ' its list argument changed as well, or the picture lands in the wrong list and shifts the
        ' indices of both lists.
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        ' The Icon is disposed as soon as AddFromImage returns, and the next step reassigns lIcon,
        ' so no Icon object outlives its own step.
        lIcon.Dispose()

        ' Closed and opened folder pictures sit at 0 and 1, one index apart.
        lStream = lAssembly.GetManifestResourceStream("File.FolderOpened.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Indices 2 to 4 are data source view, data source and solution; GetIcon's first three
        ' Cases load these same three files.
        lStream = lAssembly.GetManifestResourceStream("Data.DataSourceView.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.DataSource.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("General.Solution.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' General.Repository.ico is index 5 here and is added again at index 136.
        lStream = lAssembly.GetManifestResourceStream("General.Repository.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' MdxDesigner at 6 and MdxEditor at 7 are two separate files side by side; only the
        ' designer one is reachable through GetIcon or a single-icon method.
        lStream = lAssembly.GetManifestResourceStream("Documents.MdxDesigner.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.MdxEditor.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.Cube.ico is index 8 here and is added again at index 141.
        lStream = lAssembly.GetManifestResourceStream("Olap.Cube.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Index 9 is the first of the five add-to pictures, which run to AddToMemberProperty at
        ' 13.
        lStream = lAssembly.GetManifestResourceStream("Data.AddToRows.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.AddToColumns.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' In this list Data.AddToFilter (11) comes before Data.AddToMeasures (12), while GetIcon
        ' tests measures before filter. The Case order in GetIcon is therefore no guide to
        ' positions here.
        lStream = lAssembly.GetManifestResourceStream("Data.AddToFilter.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.AddToMeasures.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.AddToMemberProperty.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Data.MdxCommand.ico is 14 here and 56 in ImageList16Olap, so the same picture has
        ' different indices in the two 16-pixel lists.
        lStream = lAssembly.GetManifestResourceStream("Data.MdxCommand.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.QuerySettings.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Documents.Parameters.ico goes in here at index 16 and again at index 103. The two are
        ' separate entries, and removing either one shifts every index after it.
        lStream = lAssembly.GetManifestResourceStream("Documents.Parameters.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' General.History.ico at 17 ends the opening data group; the edit run begins at the next
        ' step.
        lStream = lAssembly.GetManifestResourceStream("General.History.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The edit and navigation commands run from Edit.New at 18 to Edit.ClearAll at 36.
        lStream = lAssembly.GetManifestResourceStream("Edit.New.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Edit.Open at 19 and Documents.Open at 20 are different files side by side, so an
        ' off-by-one here shows the other open picture rather than failing.
        lStream = lAssembly.GetManifestResourceStream("Edit.Open.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.Open.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Save is 21 and SaveAll 22; Edit.SaveSR, much later at 198, is a separate save picture.
        lStream = lAssembly.GetManifestResourceStream("Edit.Save.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.SaveAll.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Clipboard pictures: Cut 23, Copy 24 and Paste 25, followed by Undo 26 and Redo 27.
        lStream = lAssembly.GetManifestResourceStream("Edit.Cut.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Copy.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Paste.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Undo.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Redo.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Delete 28 and Refresh 29.
        lStream = lAssembly.GetManifestResourceStream("Edit.Delete.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Refresh.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Properties at 30 is also index 44 of ImageList16Olap and the file GetIcon(properties)
        ' returns.
        lStream = lAssembly.GetManifestResourceStream("Edit.Properties.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Find 31, Replace 32, Rename 33.
        lStream = lAssembly.GetManifestResourceStream("Edit.Find.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Replace.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.Rename.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Data.MoveUp and Data.MoveDown take 34 and 35 inside the edit run although their names
        ' carry the Data prefix; Edit.ClearAll at 36 closes the run.
        lStream = lAssembly.GetManifestResourceStream("Data.MoveUp.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.MoveDown.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.ClearAll.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The file group runs PrinterSetup 37, PageSetup 38, Printer 39 and Configuration 40.
        lStream = lAssembly.GetManifestResourceStream("File.PrinterSetup.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("File.PageSetup.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("File.Printer.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("File.Configuration.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The help pictures take indices 41 to 45.
        lStream = lAssembly.GetManifestResourceStream("Help.HelpContents.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Help.HelpIndex.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Help.HelpSearch.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Help.AboutUs.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Help.GarroTixOnWeb.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' TableDisplay 46 and Table.Settings 47 are the files GetIcon returns for tabledisplay and
        ' tablesettings.
        lStream = lAssembly.GetManifestResourceStream("Olap.TableDisplay.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Settings.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Documents.View.ico at 48; Documents.ViewEditor.ico at 105 is a separate file.
        lStream = lAssembly.GetManifestResourceStream("Documents.View.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.Exceptions.ico at 49 is the general exceptions picture; the four graded exception
        ' pictures are added much later, at 170 to 173, not next to it.
        lStream = lAssembly.GetManifestResourceStream("Olap.Exceptions.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Extract 50, then Olap.Filter 51 and SwapAxes 52.
        lStream = lAssembly.GetManifestResourceStream("Olap.Extract.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.Filter.ico at 51 is not the file GetIcon(documentfilter) returns; that is
        ' Documents.Filter.ico at 142.
        lStream = lAssembly.GetManifestResourceStream("Olap.Filter.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.SwapAxes.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Data.Function.ico at 53 is the file GetIcon(newfunction) returns.
        lStream = lAssembly.GetManifestResourceStream("Data.Function.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The closing pictures take 54 for one document, 55 for all documents and 56 for the
        ' application.
        lStream = lAssembly.GetManifestResourceStream("Documents.Close.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.CloseAll.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("File.CloseApplication.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.GraphDisplay.ico at 57 pairs with TableDisplay at 46 through GetIcon's two display
        ' Cases.
        lStream = lAssembly.GetManifestResourceStream("Olap.GraphDisplay.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The navigation pictures go First 58, Last 59, Previous 60, Next 61, in that order, so
        ' code choosing by position must use these numbers: Next is 61, not 60.
        lStream = lAssembly.GetManifestResourceStream("Edit.MoveFirst.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.MoveLast.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.MovePrevious.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.MoveNext.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The cube area pictures run from CubeStructure at 62 to CubeSetFunctionArea at 73.
        lStream = lAssembly.GetManifestResourceStream("CubeStructure.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Row 63, Column 64, Filter 65: the same order the add-to pictures use at 9 to 11.
        lStream = lAssembly.GetManifestResourceStream("CubeRowArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeColumnArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeFilterArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Member 66, Measure 67 and MemberProperty 68 follow, then ScriptArea at 69.
        lStream = lAssembly.GetManifestResourceStream("CubeMemberArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeMeasureArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeMemberPropertyArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeScriptArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Settings 70, Paramater 71 and History 72 come next; the spelling Paramater is part of
        ' the embedded name.
        lStream = lAssembly.GetManifestResourceStream("CubeSettingsArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeParamaterArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeHistoryArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubeSetFunctionArea.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The table pictures take 74 to 84. The chart group after them runs from Olap.GraphType at
        ' 85 to Graphs.Gridlines at 100.
        lStream = lAssembly.GetManifestResourceStream("Table.Average.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Difference.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Full.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.MaxMin.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Normal.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Partial.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.PercentInSeries.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.PercentInSet.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Rank.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Simple.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.Sums.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.GraphType.ico at 85 opens the chart group, followed by Bar 86, StackedBar 87 and
        ' Pie 88.
        lStream = lAssembly.GetManifestResourceStream("Olap.GraphType.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Bar.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.StackedBar.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Pie.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Area.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Line.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Bubble.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Candle 92, HiLo 93 and HiLoOpenClose 94.
        lStream = lAssembly.GetManifestResourceStream("Graphs.Candle.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.HiLo.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.HiLoOpenClose.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Polar 95 and Radar 96.
        lStream = lAssembly.GetManifestResourceStream("Graphs.Polar.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Radar.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Tools 97, then Graphs.Settings 98, the file GetIcon(graphsettings) returns; Legend 99
        ' and Gridlines 100 close the chart group.
        lStream = lAssembly.GetManifestResourceStream("Graphs.Tools.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Settings.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Legend.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Graphs.Gridlines.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.MeasureSession.ico is 101 here and 32 in ImageList16Olap.
        lStream = lAssembly.GetManifestResourceStream("Olap.MeasureSession.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The plural CubeDocuments at 102 and the singular CubeDocument at 113 are eleven places
        ' apart, not adjacent.
        lStream = lAssembly.GetManifestResourceStream("Documents.CubeDocuments.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Second copy of Documents.Parameters.ico, at index 103. The first copy is at 16.
        lStream = lAssembly.GetManifestResourceStream("Documents.Parameters.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Window 104, ViewEditor 105, Run 106.
        lStream = lAssembly.GetManifestResourceStream("Documents.Window.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.ViewEditor.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.Run.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' MultiDocument.Group 107 and MultiDocument.Panel 108 are separate from the add and remove
        ' group or panel pictures at 127 to 130.
        lStream = lAssembly.GetManifestResourceStream("MultiDocument.Group.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("MultiDocument.Panel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Cube.Connected at 109 and Cube.Unknown at 110 are adjacent.
        lStream = lAssembly.GetManifestResourceStream("Cube.Connected.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Cube.Unknown.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' StaticReport 111 precedes StaticReports 112; the newspaper pair at 118 and 119 has the
        ' opposite order, plural first.
        lStream = lAssembly.GetManifestResourceStream("Documents.StaticReport.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.StaticReports.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.CubeDocument.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.DashBoard.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Excel 115, Acrobat 116, Html 117. Mail.Excel.ico at 179 is a different file from
        ' Documents.Excel.ico here.
        lStream = lAssembly.GetManifestResourceStream("Documents.Excel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.Acrobat.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.Html.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' NewsPapers, plural, is 118, and NewsPaper, singular, is 119.
        lStream = lAssembly.GetManifestResourceStream("Documents.NewsPapers.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.NewsPaper.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("CubePlayerIcon.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The three dimension pictures take 121 to 123 here and 6, 9 and 10 in ImageList16Olap,
        ' where parent-child and virtual dimensions sit between them.
        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionStandard.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionTime.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionMeasures.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.NamedSet.ico at 124 is not the same file as Olap.NamedSetDefinition.ico at 201.
        lStream = lAssembly.GetManifestResourceStream("Olap.NamedSet.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' AddCubeDimension 125, AddRemoveObjects 126.
        lStream = lAssembly.GetManifestResourceStream("Olap.AddCubeDimension.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.AddRemoveObjects.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' AddGroup 127, AddPanel 128, RemoveGroup 129, RemovePanel 130: adds before removes, and
        ' the group picture before the panel picture within each pair.
        lStream = lAssembly.GetManifestResourceStream("AddGroup.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddPanel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("RemoveGroup.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("RemovePanel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Documents.QueryLayout.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The four new-item pictures take 132 Designer, 133 Editor, 134 Document and 135 Layout.
        lStream = lAssembly.GetManifestResourceStream("NewDesignerItem.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("NewEditorItem.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("NewDocumentItem.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("NewLayoutItem.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Second copy of General.Repository.ico, at index 136. The first copy is at 5.
        lStream = lAssembly.GetManifestResourceStream("General.Repository.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Repository.Root 137 and Repository.File 138 follow the second repository copy at 136.
        lStream = lAssembly.GetManifestResourceStream("Repository.Root.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Repository.File.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Network.Server at 139 and Olap.Database at 140 are also 3 and 4 in ImageList16Olap, and
        ' are the files GetIcon returns for repoitemserver and repoitemdatabase.
        lStream = lAssembly.GetManifestResourceStream("Network.Server.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Database.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Second copy of Olap.Cube.ico, at index 141. The first copy is at 8.
        lStream = lAssembly.GetManifestResourceStream("Olap.Cube.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Documents.Filter.ico at 142 is the GetIcon(documentfilter) picture.
        lStream = lAssembly.GetManifestResourceStream("Documents.Filter.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Measure 143, MeasureCalculated 144, Member 145, MemberCalculated 146. In ImageList16Olap
        ' these files are 30, 31, 33 and 34, because MeasureSession sits at 32 there, while here
        ' it is at 101.
        lStream = lAssembly.GetManifestResourceStream("Olap.Measure.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.MeasureCalculated.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Member.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.MemberCalculated.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Existing.Object.ico at 147 and File.PrinterPicture.ico at 148.
        lStream = lAssembly.GetManifestResourceStream("Existing.Object.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("File.PrinterPicture.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The generator pictures run from AddDocumentToDDGenerator at 149 to SRGenerator at 155.
        lStream = lAssembly.GetManifestResourceStream("AddDocumentToDDGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddDocumentToSRGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddToDDGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddToSRGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("DBGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("DDGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("SRGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Table.SubTotals.ico at 156 sits apart from the other Table pictures at 74 to 84.
        lStream = lAssembly.GetManifestResourceStream("Table.SubTotals.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Data.SearchMembers.ico at 157.
        lStream = lAssembly.GetManifestResourceStream("Data.SearchMembers.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' MoveToRows 158, MoveToColumns 159 and MoveToFilter 160 mirror AddToRows 9, AddToColumns
        ' 10 and AddToFilter 11; this method loads no move-to picture for measures.
        lStream = lAssembly.GetManifestResourceStream("Data.MoveToRows.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.MoveToColumns.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.MoveToFilter.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' SetFunction 161 and Isolate 162.
        lStream = lAssembly.GetManifestResourceStream("Olap.SetFunction.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Isolate.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("General.ABCAnalysis.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' General.LocalRepository 164, General.ABCSimulation 165 and General.Comment 166 are each
        ' the file of one GetIcon Case.
        lStream = lAssembly.GetManifestResourceStream("General.LocalRepository.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("General.ABCSimulation.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("General.Comment.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()


        ' Counting continues at 167 with Button.Help. OK is 168 and Cancel is 169.
        lStream = lAssembly.GetManifestResourceStream("Button.Help.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Button.OK.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Button.Cancel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The four exception pictures sit at 170 (All), 171 (High), 172 (Middle) and 173 (Low).
        lStream = lAssembly.GetManifestResourceStream("Olap.ExceptionsAll.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.ExceptionsHigh.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.ExceptionsMiddle.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.ExceptionsLow.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Export 174 and Import 175 carry no group prefix in their names.
        lStream = lAssembly.GetManifestResourceStream("Export.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Import.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Mail pictures: Addressbook 176, Attach 177, plain Mail 178 and Mail.Excel 179.
        lStream = lAssembly.GetManifestResourceStream("Mail.Addressbook.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Mail.Attach.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Mail.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Mail.Excel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Misc.ToolTips.ico at 180 is only an image; the ShowToolTip flag further down has no link
        ' to it in this class.
        lStream = lAssembly.GetManifestResourceStream("Misc.ToolTips.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Set operations: Difference 181, Intersect 182, Union 183. Table.Difference.ico at 75 is
        ' another file.
        lStream = lAssembly.GetManifestResourceStream("Sets.Difference.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Sets.Intersect.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Sets.Union.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The report group runs DataSource 184, Report 185, Resources 186, Server 187 and Servers
        ' 188.
        lStream = lAssembly.GetManifestResourceStream("Report.DataSource.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Report.Report.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Report.Resources.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Report.Server.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Report.Servers.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Olap.Dimension.Organize 190 and Olap.Members.Organize 191; Sets.Organize at 199 is
        ' separate.
        lStream = lAssembly.GetManifestResourceStream("Olap.Dimension.Organize.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Members.Organize.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' The panel generator pictures take indices 192 to 195.
        lStream = lAssembly.GetManifestResourceStream("AddPanelsToDDGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddPanelsToSRGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddPanelToDDGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("AddPanelToSRGenerator.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Data.Function.Active.ico at 196 is also 60 of ImageList16Olap.
        lStream = lAssembly.GetManifestResourceStream("Data.Function.Active.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' New.LocalRepository 197, Edit.SaveSR 198, Sets.Organize 199.
        lStream = lAssembly.GetManifestResourceStream("New.LocalRepository.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Edit.SaveSR.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Sets.Organize.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Dimension.Function 200, Olap.NamedSetDefinition 201 (also 42 of ImageList16Olap),
        ' Olap.Dimension.Generate 202 and General.MasterCatalog 203.
        lStream = lAssembly.GetManifestResourceStream("Dimension.Function.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.NamedSetDefinition.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Dimension.Generate.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("General.MasterCatalog.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' SortAZ 204, then SortZA 205.
        lStream = lAssembly.GetManifestResourceStream("SortAZ.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("SortZA.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Sets.PushToFiltersDB.ico at 206.
        lStream = lAssembly.GetManifestResourceStream("Sets.PushToFiltersDB.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Set.A 207 and Set.AA 208 lead to Set.AAA at 209; a picture added after Set.AAA gets
        ' index 210 and moves nothing.
        lStream = lAssembly.GetManifestResourceStream("Set.A.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Set.AA.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

        ' Set.AAA is index 209, the last entry. With 210 images the valid range is 0 to 209.
        lStream = lAssembly.GetManifestResourceStream("Set.AAA.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16)
        lIcon.Dispose()

    End Sub

    ''' <summary>
    ''' Fills ImageList32KPI with 40 pictures. Index 0 is the general KPI picture, 1 to 27 are nine
    ''' status families and 28 to 39 are four trend families, each family in Up, Down, Flat order.
    ''' In the status block, family k (counting from 0) has Up at 1 + 3k, Down at 2 + 3k and Flat at
    ''' 3 + 3k. Gauge is family 3, so GaugeUp is 10, GaugeDown 11 and GaugeFlat 12. The trend block
    ''' follows the same pattern: StandardArrow 28 to 30, StatusArrow 31 to 33, ReversedStatusArrow
    ''' 34 to 36 and Face 37 to 39.
    ''' </summary>
    Protected Overridable Sub PrepareIcons32KPI()
        ' Clearing first makes a repeated call start again at index 0 instead of appending 40 more
        ' images.
        ImageList32KPI.Images.Clear()
        ' The 32-bit depth matches the other three lists, so all four hold pictures at the same
        ' colour depth and differ only in size.
        ImageList32KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        ' 32x32 here, unlike the other three lists, which are all 16x16.
        ImageList32KPI.ImageSize = New Size(32, 32)
        ' Every name in this method except the first ends in 32 before the extension; the 16-pixel
        ' method uses the same names ending in 16.
        Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
        Dim lStream As System.IO.Stream
        Dim lIcon As Icon

        ' KPI32.ico breaks the pattern of the rest of this method, with no KPI. prefix and the
        ' size joined straight to the name.
        lStream = lAssembly.GetManifestResourceStream("KPI32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Status family 0, Shape: Up at 1 + 3 x 0 = 1, Down 2, Flat 3.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusShapeUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusShapeDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusShapeFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 1, TrafficLight: 4 to 6.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusTrafficLightUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusTrafficLightDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusTrafficLightFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 2, RoadSign: 7 to 9.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusRoadSignUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusRoadSignDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusRoadSignFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusGaugeUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusGaugeDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusGaugeFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 4, ReverseGauge: 13 to 15. The status names use Reverse while the trend block
        ' uses Reversed, and each must be typed as shown.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusReverseGaugeUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusReverseGaugeDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusReverseGaugeFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 5, Thermometer: 16 to 18.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusThermometerUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusThermometerDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusThermometerFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 6, Cilinder: 19 to 21; the embedded names are spelled Cilinder and must be looked
        ' up that way.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusCilinderUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusCilinderDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusCilinderFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 7, status Face: 22 to 24. These are StatusFace files, not the TrendFace files at
        ' 37 to 39.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusFaceUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusFaceDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusFaceFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Family 8, VarianceArrow, is the last status family: 1 + 3 x 8 = 25, so it takes 25 to 27
        ' and the trend block starts at 28.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusVarianceArrowUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusVarianceArrowDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusVarianceArrowFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Trend Icons
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStandardArrowUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStandardArrowDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStandardArrowFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' Trend family t has Up at 28 + 3t; StatusArrow is t = 1, giving 31 to 33.
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStatusArrowUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStatusArrowDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStatusArrowFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' t = 2 gives 34 to 36 for ReversedStatusArrow.
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendReversedStatusArrowUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendReversedStatusArrowDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendReversedStatusArrowFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        ' t = 3, Face: 37, 38, 39. Flat at 39 is the last image, so the list holds 40.
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendFaceUp32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendFaceDown32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendFaceFlat32.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList32KPI)
        lIcon.Dispose()
    End Sub

    ''' <summary>
    ''' Same 40-image layout as PrepareIcons32KPI, at 16x16 and with KPI.ico at index 0, so one
    ''' index picks the matching picture in either size. Index 10 is GaugeUp in both lists and index
    ''' 37 is TrendFaceUp in both. Changing the order in one method but not the other breaks that
    ''' pairing.
    ''' </summary>
    Protected Overridable Sub PrepareIcons16KPI()
        ' Clearing first keeps a repeated call from appending a second set of 40, which would
        ' break the index pairing with ImageList32KPI.
        ImageList16KPI.Images.Clear()
        ' Same depth as the 32-pixel list, so only ImageSize differs between the two KPI lists.
        ImageList16KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        ImageList16KPI.ImageSize = New Size(16, 16)
        ' Resource names here end in 16 where PrepareIcons32KPI uses 32; the rest of each name is
        ' identical, step for step.
        Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
        Dim lStream As System.IO.Stream
        Dim lIcon As Icon

        ' Index 0 here uses KPI.ico without a size suffix, where the 32-pixel list uses KPI32.ico.
        lStream = lAssembly.GetManifestResourceStream("KPI.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' Status families start at 1, as in the 32-pixel list: Shape takes 1 to 3.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusShapeUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusShapeDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusShapeFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusTrafficLightUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusTrafficLightDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusTrafficLightFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusRoadSignUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusRoadSignDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusRoadSignFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' Gauge, family 3: 10, 11, 12, matching the 32-pixel list.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusGaugeUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusGaugeDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusGaugeFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusReverseGaugeUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusReverseGaugeDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusReverseGaugeFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusThermometerUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusThermometerDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusThermometerFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusCilinderUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusCilinderDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusCilinderFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' StatusFace 22 to 24.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusFaceUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusFaceDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusFaceFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' VarianceArrow 25 to 27 ends the status block.
        lStream = lAssembly.GetManifestResourceStream("KPI.StatusVarianceArrowUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusVarianceArrowDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.StatusVarianceArrowFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' Trend Icons
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStandardArrowUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStandardArrowDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStandardArrowFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' StatusArrow trend pictures 31 to 33.
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStatusArrowUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStatusArrowDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendStatusArrowFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendReversedStatusArrowUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendReversedStatusArrowDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendReversedStatusArrowFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        ' TrendFace 37 to 39; with Flat at 39 this list also holds 40, the count the pairing with
        ' ImageList32KPI needs.
        lStream = lAssembly.GetManifestResourceStream("KPI.TrendFaceUp16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendFaceDown16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.TrendFaceFlat16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16KPI)
        lIcon.Dispose()
    End Sub

    ''' <summary>
    ''' Fills ImageList16Olap with 70 pictures, indices 0 to 69. Position in this sequence is the
    ''' index, so inserting or removing a step moves every image after it. Like PrepareIcons,
    ''' nothing here is wrapped in Try, and a resource name that matches nothing stops the method
    ''' part way through.
    ''' </summary>
    Protected Overridable Sub PrepareOlapIcons()

        ' Clearing first makes a repeated call start again at index 0 instead of appending 70 more
        ' images.
        ImageList16Olap.Images.Clear()

        ' Same 32-bit depth and 16 by 16 size as ImageList16.
        ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        ImageList16Olap.ImageSize = New Size(16, 16)
        Dim lAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
        Dim lStream As System.IO.Stream
        Dim lIcon As Icon

        ' Both 16-pixel general lists start the same way: FolderClosed at 0 and FolderOpened at 1.
        lStream = lAssembly.GetManifestResourceStream("File.FolderClosed.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("File.FolderOpened.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Edit.New.ico at 2 is the same file as 18 in ImageList16.
        lStream = lAssembly.GetManifestResourceStream("Edit.New.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Server 3, Database 4, Cube 5. The cube is 5 here, not the 8 or 141 it holds in
        ' ImageList16, so an index cannot be carried between the two 16-pixel lists.
        lStream = lAssembly.GetManifestResourceStream("Network.Server.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Database.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Cube.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Dimension types take 6 to 10: Standard, ParentChild, Virtual, Time, Measures.
        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionStandard.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionParentChild.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionVirtual.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionTime.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DimensionMeasures.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Olap.Hierarchy.ico at 11 uses the spelling Hierarchy, whereas the three files at 46 to
        ' 48 are spelled Heirarchy; each name must be typed exactly as it is embedded.
        lStream = lAssembly.GetManifestResourceStream("Olap.Hierarchy.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' LevelAll is index 12 and the numbered levels follow it directly, so LevelN sits at 12 +
        ' N: Level1 is 13, Level3 is 15 and Level16 is 28. The numbered pictures stop at Level16,
        ' so this block covers depths 1 to 16 only.
        lStream = lAssembly.GetManifestResourceStream("Olap.LevelAll.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Level1 at 13 = 12 + 1.
        lStream = lAssembly.GetManifestResourceStream("Olap.Level1.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level2.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level3.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level4.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level5.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level6.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level7.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Level8 at 20 = 12 + 8.
        lStream = lAssembly.GetManifestResourceStream("Olap.Level8.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level9.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level10.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level11.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level12.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level13.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level14.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level15.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Level16.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Measure and member pictures start right after Level16. MeasureGroup is 29, Measure 30,
        ' Member 33, and KPI.ico lands at 37.
        lStream = lAssembly.GetManifestResourceStream("Olap.MeasureGroup.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Measure.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' MeasureCalculated 31 and MeasureSession 32.
        lStream = lAssembly.GetManifestResourceStream("Olap.MeasureCalculated.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.MeasureSession.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Member.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Member variants: Calculated 34, Session 35, Function 36.
        lStream = lAssembly.GetManifestResourceStream("Olap.MemberCalculated.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.MemberSession.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.MemberFunction.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("KPI.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Olap.MemberCache.ico at 38 follows KPI at 37.
        lStream = lAssembly.GetManifestResourceStream("Olap.MemberCache.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Plural before singular in both pairs: MemberDefinitions 39, MemberDefinition 40,
        ' NamedSetDefinitions 41, NamedSetDefinition 42.
        lStream = lAssembly.GetManifestResourceStream("Olap.MemberDefinitions.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.MemberDefinition.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.NamedSetDefinitions.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.NamedSetDefinition.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Action.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Edit.Properties.ico at 44 is the same file as 30 of ImageList16.
        lStream = lAssembly.GetManifestResourceStream("Edit.Properties.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Olap.Perspective.ico at 45.
        lStream = lAssembly.GetManifestResourceStream("Olap.Perspective.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' The three hierarchy pictures take indices 46 (regular), 47 (parent) and 48 (attribute).
        lStream = lAssembly.GetManifestResourceStream("Olap.HeirarchyRegular.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.HeirarchyParent.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.HeirarchyAttribute.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' PP_Member 49, PP_PTD_Member 50, PP_Range 51, PTD_Member 52; the underscores are part of
        ' each embedded name.
        lStream = lAssembly.GetManifestResourceStream("Olap.PP_Member.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.PP_PTD_Member.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.PP_Range.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.PTD_Member.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Time_Member 53 and Time_Member_FromTo 54.
        lStream = lAssembly.GetManifestResourceStream("Olap.Time_Member.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.Time_Member_FromTo.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Documents.Drill.ico at 55, then Data.MdxCommand at 56 and Data.Aggregation at 57.
        lStream = lAssembly.GetManifestResourceStream("Documents.Drill.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.MdxCommand.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Data.Aggregation.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' AddFilter 58 and RemoveFilter 59.
        lStream = lAssembly.GetManifestResourceStream("Table.AddFilter.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Table.RemoveFilter.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' Data.Function.Active.ico at 60 is also 196 of ImageList16.
        lStream = lAssembly.GetManifestResourceStream("Data.Function.Active.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' FolderClosedGreen 61 and FolderClosedBlue 62 have no File. prefix, unlike the
        ' FolderClosed picture at 0.
        lStream = lAssembly.GetManifestResourceStream("FolderClosedGreen.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("FolderClosedBlue.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        ' The six drill-down and drill-up pictures take indices 63 to 68. DrillSetMember is 69,
        ' the last image in the list.
        lStream = lAssembly.GetManifestResourceStream("Olap.DrillDownLevel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DrillDownMember.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DrillDownSet.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DrillUpLevel.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DrillUpMember.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DrillUpSet.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()

        lStream = lAssembly.GetManifestResourceStream("Olap.DrillSetMember.ico")
        lIcon = New Icon(lStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(lIcon, ImageList16Olap)
        lIcon.Dispose()
    End Sub

    ''' <summary>
    ''' Empty hook. The base adds no menus, so an override does not need to call MyBase.
    ''' </summary>
    Protected Overridable Sub PrepareMenus()

    End Sub

    ''' <summary>
    ''' Empty hook for the general toolbar. An override does not need to call MyBase.
    ''' </summary>
    Protected Overridable Sub PrepareGeneralToolbar()

    End Sub

    ''' <summary>
    ''' Empty hook for the application toolbar. An override does not need to call MyBase.
    ''' </summary>
    Protected Overridable Sub PrepareApplicationToolbar()

    End Sub

    ''' <summary>
    ''' Nothing in this class reads or assigns mvarIsNewWindow, so it keeps the Boolean default
    ''' False unless a subclass sets it; being Protected, it is visible only to subclasses.
    ''' </summary>
    Protected mvarIsNewWindow As Boolean
    ''' <summary>
    ''' Because Handles MyBase.Load sits on this Overridable method, an override already runs on
    ''' Load through this wiring. Giving the override its own Handles clause as well would run it
    ''' twice. The base body is empty, so an override does not need to call MyBase.
    ''' </summary>
    Protected Overridable Sub OnMeLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Wired the same way as OnMeLoad, for the Activated event. That event fires every time the
    ''' form becomes active, not only once.
    ''' </summary>
    Protected Overridable Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub

    ''' <summary>
    ''' Set to False explicitly, which is also the Boolean default; no handler here changes it,
    ''' including OnMeClosing, whose body is empty.
    ''' </summary>
    Protected mvarIsApplicationClosing As Boolean = False
    ''' <summary>
    ''' Handles the Closing event. An override that sets e.Cancel to True keeps the form open. The
    ''' same Handles rule as for OnMeLoad applies, so the override must not add its own Handles
    ''' clause.
    ''' </summary>
    Protected Overridable Sub OnMeClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Unlike the handlers around it, this has no Handles clause and no AddHandler in this class,
    ''' so it runs only if something attaches it to an event.
    ''' </summary>
    Protected Overridable Sub OnDockingManagerActiveDocumentChanged(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Protected, so a subclass can set this field directly and bypass the ShowToolTip setter along
    ''' with any override of it.
    ''' </summary>
    Protected mvarShowToolTip As Boolean = True
    ''' <summary>
    ''' The setter only stores the flag, and no control in this class reads it. The value starts as
    ''' True.
    ''' </summary>
    Public Overridable Property ShowToolTip() As Boolean
        Get
            ' An override of ShowToolTip that stores its value elsewhere leaves this field at its
            ' last value, so subclass code that reads mvarShowToolTip directly could disagree with
            ' the property.
            Return mvarShowToolTip
        End Get
        Set(ByVal Value As Boolean)
            ' Any Boolean is stored as given, and the setter raises no event, so nothing is
            ' notified of the change.
            mvarShowToolTip = Value
        End Set
    End Property

    ''' <summary>
    ''' Always Nothing in this class. A real panel comes only from a subclass that overrides this,
    ''' so callers of the base must allow for Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property DockingPanel() As GarroTix.DockingManager.DockPanel
        Get
            ' Because the base returns Nothing, reading a member through DockingPanel on a form
            ' that does not override it throws a NullReferenceException.
            Return Nothing
        End Get
    End Property

End Class
End Namespace
