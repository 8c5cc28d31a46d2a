Namespace GarroTix.CubePlayer.Viewer
    ''' <summary>
    ''' Fixed settings read by the viewer. Every field is ReadOnly, so only its initializer or a
    ''' shared constructor of this module can set it. No caller can change a value at run time.
    ''' </summary>
    Module GlobalVariables

#Region " Private Variables "

        ''' <summary>
        ''' Specifies  if the selected mode is dynamic or static.
        ''' Default is dynamic Cube Mode
        ''' </summary>
        Private ReadOnly m_nCubeMode As Enum_CubeMode_CPDesigner = Enum_CubeMode_CPDesigner.CM_Normal

        ''' <summary>
        ''' Specifies  Excel Version which has been installed on system.
        ''' </summary>
        Private ReadOnly m_nExcelVersion As Integer = 7

        ''' <summary> Specifies whether the file is saved as XML </summary>
        Private ReadOnly m_bSaveAsXML As Boolean = False

        ''' <summary>
        ''' Backs SaveDefaultAggregation and is False by its initializer.
        ''' </summary>
        Private ReadOnly m_bSavedefaultaggr As Boolean = False

        ''' <summary> specifies datasource for the file </summary>
        Private ReadOnly _objCubeDataSource As clsCubeDataSource

        ''' <summary> Holds the file extension for saving the file </summary>
        Private ReadOnly _strFileExtension As String

        ''' <summary> Holds the name of layout file </summary>
        Private ReadOnly _strLayoutFile As String

        ''' <summary> report generator mode.by default it is cube player mode </summary>
        Private ReadOnly m_sReportGeneratorName As Enum_ReportGeneratorMode_CP

        ''' <summary> Specifies name of the subect cube viewer is opening </summary>
        Private ReadOnly _strSubjectCubeName As String = ""

        ''' <summary> stores the datasource name vaiable </summary>
        Private ReadOnly m_sdataSourceName As String 'stores the datasource name

#End Region

#Region " Public Variables And properties "

        ''' <summary>Specifies  if the selected mode is dynamic or static.
        ''' Default is dynamic Cube Mode</summary>
        ''' <remarks> 'C1/OV.094.09 - Enhancement - Cube Viewer Parameters </remarks>
        Public ReadOnly Property CubeMode() As Enum_CubeMode_CPDesigner
            Get
                Return m_nCubeMode
            End Get
        End Property

        Public ReadOnly Property SaveAsXML() As Boolean
            Get
                Return m_bSaveAsXML
            End Get
        End Property

        ''' <summary>
        ''' Property to return the file extension for file to be saves as
        ''' </summary>
        Public ReadOnly Property FileExtension() As String
            Get
                ' The backing string has no initializer, so it holds Nothing rather than an empty
                ' string unless a shared constructor assigns it. LayoutFile and DataSourceName
                ' work the same way.
                Return _strFileExtension
            End Get
        End Property

        ''' <summary> Holds name of the Layout file to be used in Cube Viewer setup </summary>
        Public ReadOnly Property LayoutFile() As String
            Get
                Return _strLayoutFile
            End Get
        End Property

        ''' <summary> Returns Excel Version Number </summary>
        Public ReadOnly Property ExcelVrsn() As Integer
            Get
                ' 7 is only the field initializer. Nothing here reads the installed Excel to set
                ' it.
                Return m_nExcelVersion
            End Get
        End Property

        ''' <summary>
        ''' Gives whether to save the default aggregation flag in cubeviewer file
        ''' </summary>
        Public ReadOnly Property SaveDefaultAggregation() As Boolean
            Get
                Return m_bSavedefaultaggr
            End Get
        End Property

        ''' <summary> specifies datasource for the file </summary>
        Public ReadOnly Property CubeDataSource() As clsCubeDataSource
            Get
                ' The field has no initializer, so this returns Nothing unless a shared
                ' constructor assigns it.
                Return _objCubeDataSource
            End Get
        End Property

        ''' <summary> Gives the subject cube name ( for which viewer was opened) </summary>
        Public ReadOnly Property SubjectCubeName() As String
            Get
                ' Its initializer makes this an empty string, not Nothing.
                Return _strSubjectCubeName
            End Get
        End Property

        ''' <summary> find which process has called the cube viewer (eg. report generator) </summary>
        Public ReadOnly Property ReportGeneratorName() As Enum_ReportGeneratorMode_CP
            Get
                ' With no initializer, the enum field holds whichever member has the value zero.
                Return m_sReportGeneratorName
            End Get
        End Property

        Public ReadOnly Property DataSourceName() As String
            Get
                Return m_sdataSourceName
            End Get
        End Property

#End Region

    End Module
End Namespace
