' Extends the query designer form with drop handling for the row, column, filter and measure
' zones, and can be handled as a savable document. It also keeps per-form state: a catalog file
' and its path, a master flag, first-run and MDX-tab flags, a last Excel save location, and a
' history index.
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports System.Windows.Forms
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements ISavableDocument


    ''' <summary>
    ''' Backing field for IsDisposing, which starts as False.
    ''' </summary>
    Protected mvarIsDisposing As Boolean = False
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return mvarIsDisposing
        End Get
    End Property


    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        TabPageContextMenuStrip = TabPagePopupMenu
    End Sub

    Public Event ParamButtonClicked As GarroTix.ParamDisplay.ParamButtonClickedEventHandler

    Dim CPcatalogFileO As CPCatalogFile = Nothing
    Dim CPcatalogFilePath As String = ""
    Dim ISCatalogFile As Boolean = False

    ''' <summary>
    ''' Backing field for CPIsMaster.
    ''' </summary>
    Dim bIsMaster As Boolean = False
    Public IsFirstRun As Boolean = False
    Public IsMDXTabVisibleInDesigner As Boolean = False
    Dim LastExcelLocationToSave As String = ""
    Public LOCAL_CUBE_MDX As String = ""

    Public Property CPIsMaster As Boolean
        Set(value As Boolean)
            Me.bIsMaster = value
        End Set
        Get
            Return Me.bIsMaster
        End Get
    End Property
    ''' <summary>
    ''' Reads only the first format in the drag data. A catalog file is refused with a message and
    ''' nothing is dropped. Otherwise zoneName selects the target list, so "rows" calls
    ''' RowDataSource.DropItemOnListView(o, True). An unmatched zone name or empty drag data does
    ''' nothing.
    ''' </summary>
    Public Sub DesioSeDropNaTablicu(ByVal zoneName As String, ByVal e As System.Windows.Forms.DragEventArgs)

        Try
            Dim format() As String = e.Data.GetFormats()
            If format.Length > 0 Then
                Dim o As Object = e.Data.GetData(format(0))
                If TypeOf (o) Is CPCatalogFile Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00120_NOT_SUPORTED + vbCrLf + My.Resources.CubePlayerLocalization.Z00120_NOT_SUPORTED1 + "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z00120_NOT_SUPORTED2 + vbCrLf + My.Resources.CubePlayerLocalization.Z00120_NOT_SUPORTED3 + "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z00120_NOT_SUPORTED31 + "!", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Select Case zoneName
                    Case "rows"
                        RowDataSource.DropItemOnListView(o, True)
                    Case "columns"
                        ColumnDataSource.DropItemOnListView(o, True)
                    Case "filter"
                        FilterDataSource.DropItemOnListView(o, True)
                    Case "measures"
                        MeasureDataSource.DropItemOnListView(o, True)
                End Select
            End If
        Catch ex As Exception
            ' Any failure during the drop is passed to this handler instead of being rethrown.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Used for store Actual query parts in same Object
    ''' </summary>
    ''' <remarks></remarks>
    Private mvarCPInnerXMLs As CPInnerDesignerXMLs


    ''' <summary>
    ''' Current history position, starting at 0.
    ''' </summary>
    Private mvarCurrentHistoryIndex As Integer = 0


End Class
End Namespace
