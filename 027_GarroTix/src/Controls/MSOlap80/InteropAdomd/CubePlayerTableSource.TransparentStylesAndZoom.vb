' Applies named background-image styles to the query table and its graph, sets the grid highlight
' colour, rescales grid style fonts by a zoom ratio, and deletes grid styles whose names carry
' certain prefixes. Each style setter writes the same three settings to two places: the
' IQueryTableStyle store through SetValue keys and the matching properties on QueryTableResult. A
' new style name must therefore be added to both stores, and to both setters if the graph should
' offer it too. Font scaling divides ZoomActual by ZoomPrevious, so both must hold meaningful
' values before Set_Font_Size runs.
Option Strict Off
Option Explicit On

Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext

Imports System.Windows.Forms

Imports GarroTix.Controls.MSOlap80.InteropAdomd.Parser

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Common.ErrorInfo

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Definitions

Imports GarroTix.Utility


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.WinForms


Imports System.Data.OleDb



Namespace Controls.MSOlap80.InteropAdomd


    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "DEF_PROPERITIES"
#End Region

#Region "Funkcija za postavljanje stila Table-a sa ili bez pozadinske slike"
        ''' <summary>
        ''' Compares TableStyleName with = against ten fixed names and records flag, name and image
        ''' for the one that matches. Only "TR Green", "TR Blue" and "TR Black" also paint the grid
        ''' control's background. Any other listed name only records the setting. Anything unlisted,
        ''' including an empty name, falls to the Else branch and clears everything.
        ''' </summary>
        Public Sub SetTableStyleTransparent(ByVal TableStyleName As String)

            ' Stretch scales the image to fill the whole grid control rather than tiling it.
            If TableStyleName = "TR Green" Then
                Me.GridQueryControl.BackgroundImage = My.Resources.PozadinaGreen
                Me.GridQueryControl.BackgroundImageLayout = ImageLayout.Stretch
                ' The three SetValue keys use the same names as the QueryTableResult properties
                ' set just below, with a _Tablica suffix. The graph setter uses the same names
                ' with _Graf instead.
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaGreen)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaGreen
            ElseIf TableStyleName = "TR Blue" Then
                Me.GridQueryControl.BackgroundImage = My.Resources.PozadinaBlue
                Me.GridQueryControl.BackgroundImageLayout = ImageLayout.Stretch
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaBlue)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaBlue

            ElseIf TableStyleName = "TR Black" Then
                Me.GridQueryControl.BackgroundImage = My.Resources.PozadinaBlack
                Me.GridQueryControl.BackgroundImageLayout = ImageLayout.Stretch
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaBlack)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaBlack

            ElseIf TableStyleName = "TR Oak" Then
                ' From here on, branches leave GridQueryControl untouched, so the grid keeps
                ' whatever background image it already had. For example, choosing "TR Oak" after
                ' "TR Green" stores the oak image, but the green image stays on screen.
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaOak)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaOak

            ElseIf TableStyleName = "TR SteelBlue" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaSteelBlue)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaSteelBlue

            ElseIf TableStyleName = "TR Dust" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaDust)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaDust

            ElseIf TableStyleName = "TR Dark" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaDark)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaDark

            ElseIf TableStyleName = "TR Red" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaRed)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaRed


            ElseIf TableStyleName = "TR Brown" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaBrown)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaBrown

            ElseIf TableStyleName = "TR LightGreen" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaLightGreen)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaLightGreen

            Else
                ' Reset path: the flag becomes False, the name "" and the image Nothing in both
                ' stores, and the grid image is removed. BackgroundImageLayout is left at its last
                ' value.
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", False)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", "")
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", Nothing)
                Me.QueryTableResult.IsItStilSaSlikom_Tablica = False
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Tablica = ""
                Me.QueryTableResult.StilSaSlikom_Slika_Tablica = Nothing
                Me.GridQueryControl.BackgroundImage = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Uses the same ten names and the same resource images as the table setter, but writes
        ''' only the _Graf keys and properties. It never changes any control, so the stored values
        ''' are its only effect.
        ''' </summary>
        Public Sub SetGraphStyleTransparent(ByVal TableStyleName As String)

            If TableStyleName = "TR Green" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaGreen)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaGreen

            ElseIf TableStyleName = "TR Blue" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaBlue)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaBlue

            ElseIf TableStyleName = "TR Black" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaBlack)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaBlack

            ElseIf TableStyleName = "TR Oak" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaOak)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaOak

            ElseIf TableStyleName = "TR SteelBlue" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaSteelBlue)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaSteelBlue

            ElseIf TableStyleName = "TR Dust" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaDust)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaDust

            ElseIf TableStyleName = "TR Dark" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaDark)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaDark

            ElseIf TableStyleName = "TR Red" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaRed)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaRed

            ElseIf TableStyleName = "TR LightGreen" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaLightGreen)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaLightGreen

            ElseIf TableStyleName = "TR Brown" Then
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", True)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", TableStyleName)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", My.Resources.PozadinaBrown)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = True
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = TableStyleName
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = My.Resources.PozadinaBrown

            Else
                ' Any unlisted name clears the graph settings in both stores. The table's own
                ' image settings are left as they were.
                Me.IQueryTableStyle.SetValue("IsItStilSaSlikom_Graf", False)
                Me.IQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Graf", "")
                Me.IQueryTableStyle.SetValue("StilSaSlikom_Slika_Graf", Nothing)
                Me.QueryTableResult.IsItStilSaSlikom_Graf = False
                Me.QueryTableResult.StilSaSlikom_NazivSlike_Graf = ""
                Me.QueryTableResult.StilSaSlikom_Slika_Graf = Nothing
            End If

        End Sub

#End Region

#Region "Funkcija za overvriding highlight stila"
        ''' <summary>
        ''' Gives the "Highlight" style an opaque light blue (alpha 255, red 180, green 220, blue
        ''' 254) on the main grid and, if present, on the MULTI grid. GridQueryResults itself is
        ''' dereferenced without a check, so it must exist when this runs. Its Styles collection and
        ''' the named style are both checked before use.
        ''' </summary>
        Private Sub SetHighlightStyle()
            If Not Me.GridQueryResults.Styles Is Nothing Then
                If Not Me.GridQueryResults.Styles("Highlight") Is Nothing Then Me.GridQueryResults.Styles("Highlight").BackColor = Color.FromArgb(255, 180, 220, 254)
            End If

            ' AndAlso stops evaluation when the MULTI grid is Nothing, so its Styles property is
            ' never read on a missing grid.
            If Not Me.GridQueryResults_MULTI Is Nothing AndAlso Not Me.GridQueryResults_MULTI.Styles Is Nothing Then
                If Not Me.GridQueryResults_MULTI.Styles("Highlight") Is Nothing Then Me.GridQueryResults_MULTI.Styles("Highlight").BackColor = Color.FromArgb(255, 180, 220, 254)
            End If
        End Sub
#End Region

#Region "Za zoom"
        ''' <summary>
        ''' Zoom factor that fonts should end up at. It is stored without validation, so zero or
        ''' negative values are accepted here.
        ''' </summary>
        Public Property ZoomActual() As Single

            Get
                Return Me.mvarZoomActual
            End Get

            Set(ByVal value As Single)
                Me.mvarZoomActual = value
            End Set
        End Property

        ''' <summary>
        ''' Zoom factor that the current font sizes were built for; Set_Font_Size divides by it. A
        ''' zero value makes the Single division infinite, and the Font constructor rejects a size
        ''' that is non-positive or infinite with an ArgumentException.
        ''' </summary>
        Public Property ZoomPrevious() As Single

            Get
                Return Me.mvarZoomPrevious
            End Get

            Set(ByVal value As Single)
                Me.mvarZoomPrevious = value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds one named style's font on the main grid at SizeInPoints * ZoomActual /
        ''' ZoomPrevious, keeping its family and style. For example, 10 pt with ZoomActual 1.5 and
        ''' ZoomPrevious 1.0 gives 15 pt; with the zooms swapped afterwards, 15 pt goes back to 10
        ''' pt. If ZoomPrevious is not updated between calls, repeated calls compound the ratio. The
        ''' MULTI grid is not touched.
        ''' </summary>
        Private Sub Set_Font_Size(ByVal STYLE_ATTRIBUTE As String)
            ' A style with no font of its own is skipped, so only styles that already carry a Font
            ' get resized.
            If Me.GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font Is Nothing Then
                ' NOP
            Else
                ' The three-argument Font constructor measures size in points, which matches
                ' SizeInPoints on the input side. The ratio is therefore applied without any unit
                ' change.
                Me.GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font = New System.Drawing.Font(Me.GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font.FontFamily, Me.GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font.SizeInPoints * ZoomActual / ZoomPrevious, Me.GridQueryResults.Styles.Item(STYLE_ATTRIBUTE).Font.Style)
            End If
        End Sub
#End Region

#Region "Funkcija za screening da li del. kustom. stilovi"
        ''' <summary>
        ''' Removes styles whose names start with "This", "New_", "NewSty", "NCMS" or "NRMS" from
        ''' the given grid, but only at index 21 and above. Styles at indices 0 to 20 are never
        ''' examined, whatever their names.
        ''' </summary>
        Private Sub GridClearNewStyles(ByVal mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)
            ' Any exception, such as a style whose Name is Nothing, is swallowed and ends the loop
            ' early. Styles not yet visited at that point stay in the collection.
            Try
                ' Walking from the last index down means a Remove only shifts entries already
                ' visited. With Count 25 the loop checks 24, 23, 22 and 21. With Count 21 or less
                ' it does not run at all.
                For indix As Integer = mygridcontrol.Styles.Count - 1 To 21 Step -1
                    ' Or does not short-circuit, so all five StartsWith calls run for every style,
                    ' even after one has already matched.
                    If mygridcontrol.Styles(indix).Name.StartsWith("This") Or mygridcontrol.Styles(indix).Name.StartsWith("New_") Or mygridcontrol.Styles(indix).Name.StartsWith("NewSty") Or mygridcontrol.Styles(indix).Name.StartsWith("NCMS") Or mygridcontrol.Styles(indix).Name.StartsWith("NRMS") Then
                        ' Removal goes by the style object taken from the current index rather
                        ' than by name.
                        mygridcontrol.Styles.Remove(mygridcontrol.Styles(indix))
                    End If


                Next
            Catch ex As Exception

            End Try
        End Sub
#End Region

    End Class

End Namespace
