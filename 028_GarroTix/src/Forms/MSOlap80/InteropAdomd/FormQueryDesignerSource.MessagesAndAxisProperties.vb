' Builds the warning shown about creating a local cube, sets the measures caption and tool button
' text to match the axis that holds measures, and supplies axis helpers. The row and column
' hierarchy strings join each hierarchy name with ".CurrentMember" into a comma-separated list.
' They prefer the axis's checked hierarchies and otherwise take all of its non-measure
' hierarchies. LOCAL_CUBE_MESSAGE sets the shared LOCAL_CUBE_MDX_HAS_ERRORS flag once the user has
' dismissed the warning. ServerType2005AndUp checks the selected cube's server type against a
' fixed range.
Imports System.Windows.Forms
Imports GarroTixInteropAdomdDimensionSource
Imports GarroTixCommonDefinitions.DimensionOrMeasure
Imports GarroTixCommonDefinitions.BasicDataItemTypes
Imports GarroTix.Messaging.MSOlap80.Regular
Imports GarroTixInteropAdomdSolution.Server.Tuple
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTixAdomdConstants.SESEnums
Imports GarroTixAdomdServer2000

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.Drawing.Color

Namespace Forms.MSOlap80.InteropAdomd

Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "Declarations"

#End Region

#Region "Routines"


    ''' <summary>
    ''' MessageNumber 0 names the row axis and 1 the column axis. Any other value leaves ThePosition
    ''' empty, so the message starts with " - " and the third sentence names no axis.
    ''' </summary>
    Private Sub LOCAL_CUBE_MESSAGE(ByVal MessageNumber As Integer, ByVal Somename As String)
        Dim ThePosition As String
        Dim poruka As String = ""
        Dim RedAK As String = My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_ROW

        Dim RedAT As String = My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_COLUMN


        ThePosition = ""

        If MessageNumber = 0 Then
            ThePosition = RedAK
        ElseIf MessageNumber = 1 Then
            ThePosition = RedAT
        End If


        poruka = ThePosition & " - " & My.Resources.CubePlayerLocalization.Z0033_CREATE_LOCAL_CUBE & _
        vbNewLine & vbNewLine

        poruka &= My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_1 & vbNewLine

        poruka &= My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_2 & "." & vbNewLine & vbNewLine


        poruka &= My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_3 & ", " & ThePosition & " " & My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_4 & "." & vbNewLine & vbNewLine


        poruka &= My.Resources.CubePlayerLocalization.Z0033_LOCAL_CUBE_5 & "."


        ' The box is modal, so the flag below is set only after the user closes it.
        MessageBox.Show(poruka, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        ' Set on every call, whatever MessageNumber was.
        LOCAL_CUBE_MDX_HAS_ERRORS = True

    End Sub

    ''' <summary>
    ''' Picks the rows or columns text from IsMeasureInColumn and writes the same text to both the
    ''' caption and the measure position tool button when that button exists. Nothing changes when
    ''' MeasureDataSource is Nothing.
    ''' </summary>
    Protected Sub PostaviCaptionZaMjere()
        Try
            If IsMeasureInColumn Then


                If Not MeasureDataSource Is Nothing Then

                    MeasureDataSource.Caption = My.Resources.CubePlayerLocalization.Z0021_MEASURES_IN_COLUMNS

                    If Not MeasureDataSource.ToolButtonMeasurePosition Is Nothing Then
                        MeasureDataSource.ToolButtonMeasurePosition.Text = My.Resources.CubePlayerLocalization.Z0021_MEASURES_IN_COLUMNS
                    End If

                End If


            Else

                If Not MeasureDataSource Is Nothing Then
                    MeasureDataSource.Caption = My.Resources.CubePlayerLocalization.Z0021_MEASURES_IN_ROWS
                    If Not MeasureDataSource.ToolButtonMeasurePosition Is Nothing Then
                        MeasureDataSource.ToolButtonMeasurePosition.Text = My.Resources.CubePlayerLocalization.Z0021_MEASURES_IN_ROWS
                    End If
                End If

            End If

        Catch ex As Exception
            ' Any exception while setting the localized captions falls back to this fixed,
            ' untranslated caption.
            MeasureDataSource.Caption = "Measures"
        End Try


    End Sub

#End Region

#Region "Properties"

    Private Property UseTuplesInRows() As Boolean
        Get
            Return mvarUseTuplesInRows
        End Get
        Set(ByVal value As Boolean)
            mvarUseTuplesInRows = value
        End Set
    End Property

    Private Property UseTuplesInCols() As Boolean
        Get
            Return mvarUseTuplesInCols
        End Get
        Set(ByVal value As Boolean)
            mvarUseTuplesInCols = value
        End Set
    End Property


    ''' <summary>
    ''' For checked row hierarchies "[Date]" and "[Product]" this returns "[Date].CurrentMember,
    ''' [Product].CurrentMember". A non-Nothing CPHierarchiesChecked is used even when it is empty,
    ''' which yields "" instead of falling back to all row hierarchies.
    ''' </summary>
    Private ReadOnly Property RowHierarchiesString() As String
        Get
            Dim strRowsHierarchies As String = ""
            Dim clsCubePlayer As CPHeirarchy
            Dim strDimName As String
            If Not RowDataSource.CPHierarchiesChecked Is Nothing Then
                For Each strDimName In RowDataSource.CPHierarchiesChecked
                    strRowsHierarchies &= strDimName & ".CurrentMember, "
                Next

                'Remove Last ", "
                If strRowsHierarchies.Length > 2 Then
                    strRowsHierarchies = strRowsHierarchies.Substring(0, strRowsHierarchies.Length - 2)
                End If

                Return strRowsHierarchies
            Else

                For Each clsCubePlayer In RowDataSource.CPHeirarchies
                    ' Measure hierarchies are skipped so that only dimension hierarchies get a
                    ' CurrentMember reference.
                    If clsCubePlayer.Heirarchy.IsMeasureHierarchy = False Then
                        strRowsHierarchies &= clsCubePlayer.UniqueName & ".CurrentMember, "
                    End If

                Next

                'Remove Last ", "
                If strRowsHierarchies.Length > 2 Then
                    strRowsHierarchies = strRowsHierarchies.Substring(0, strRowsHierarchies.Length - 2)
                End If

                Return strRowsHierarchies

            End If

        End Get
    End Property

    ''' <summary>
    ''' Mirrors RowHierarchiesString for the column axis, so a change to one should be made to both.
    ''' </summary>
    Private ReadOnly Property ColHierarchiesString() As String
        Get
            Dim sbColHierarchies As String = ""
            Dim clsCubePlayer As CPHeirarchy
            Dim strDimName As String

            If Not ColumnDataSource.CPHierarchiesChecked Is Nothing Then

                For Each strDimName In ColumnDataSource.CPHierarchiesChecked
                    sbColHierarchies &= strDimName & ".CurrentMember, "
                Next

                'Remove Last ", "
                If sbColHierarchies.Length > 2 Then
                    sbColHierarchies = sbColHierarchies.Substring(0, sbColHierarchies.Length - 2)
                End If

                Return sbColHierarchies
            Else

                For Each clsCubePlayer In ColumnDataSource.CPHeirarchies
                    If clsCubePlayer.Heirarchy.IsMeasureHierarchy = False Then
                        sbColHierarchies &= clsCubePlayer.UniqueName & ".CurrentMember, "
                    End If

                Next

                'Remove Last ", "
                If sbColHierarchies.Length > 2 Then
                    sbColHierarchies = sbColHierarchies.Substring(0, sbColHierarchies.Length - 2)
                End If

                Return sbColHierarchies

            End If
        End Get
    End Property

    Private ReadOnly Property ServerType2005AndUp() As Boolean

        Get
            ' True only for server type values 1 through 4. And does not short-circuit, so both
            ' comparisons are always evaluated.
            If CInt(Me.SelectedCube.ServerType) > 0 And CInt(Me.SelectedCube.ServerType) < 5 Then
                Return True
            Else
                ' Nothing converts to False for a Boolean, so every other server type, including
                ' 0, reads as False.
                Return Nothing
            End If
        End Get
    End Property

#End Region

End Class
End Namespace
