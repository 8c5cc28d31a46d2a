' Builds and hands out the client's list of built-in chart colour schemes through one read-only
' property. The list lives in the field mvarQueryGraphColorSchemas and is filled only while that
' field's collection is empty. Each scheme is built in its own block in the same way. A new
' QueryGraphColorSchema gets a name, a background colour, a plot-area colour and fifty data point
' colours, and is then appended with Add. Every colour comes from ColorTranslator.FromOle applied
' to an integer whose three low bytes hold red, green and blue, lowest first. The order of the
' blocks fixes the order of the schemes in the returned collection. A change to one block
' therefore leaves every other scheme untouched.
Imports GarroTix.ADOHelper
Imports GarroTixAdomdServer2000

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryBuilding
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Enumerations
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CollectionClasses
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OlapObjects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.StructuralInformation
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Language
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FormulaObjects

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParsing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryInterpretation

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryInterpretation.QueryPartSpecificParsing

Imports GarroTix.Orion.Core
Imports GarroTix.MiniGraph
Imports GarroTix.Utility
Imports GarroTix.Common.Definitions

Imports System.Security.Permissions
Imports System.Security
Imports System.Windows.Forms

Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Threading.Thread

Imports System.Collections.CollectionBase
Imports System.Collections.DictionaryBase

Partial Public Class Client

#Region " Declaration - Query graph color schemas "

	''' <summary>
	''' Returns the built-in chart colour schemes and builds them on the first read. Nine
	''' schemes are added in a fixed order: Red Sky, Office, Origin, Metro, Black, Green leafs,
	''' Pastel, Blue pallete and Dark ambient, then Neon lights. The getter returns the field
	''' itself, so every call hands back the same collection and never builds a fresh set.
	''' </summary>
	Public ReadOnly Property QueryGraphColorSchemas() As QueryGraphColorSchemas
		Get
			' The schemes are added only when the collection is empty. If anything is added
			' before the first read, none of the built-in schemes are added. If a caller
			' empties the collection, the next read adds all ten again. The field must already
			' hold a collection, because reading Count on Nothing throws a
			' NullReferenceException.
			If mvarQueryGraphColorSchemas.Count = 0 Then
				' This one variable is reused for every scheme. Each block starts by assigning
				' a New instance to it.
				Dim item As QueryGraphColorSchema
				
				' Red Sky is added first, so it comes first in the collection.
				item = New QueryGraphColorSchema
				' The getter never looks a scheme up by name and never checks names for repeats.
				' ItemName is only text stored on the object, so changing a string here changes
				' the name every caller reads for that scheme.
				item.ItemName = "Red Sky"
				' Only this scheme sets IsUserDefined explicitly. The other nine leave it at
				' whatever a new QueryGraphColorSchema starts with.
				item.IsUserDefined = False
				
				' FromOle reads the integer as &H00BBGGRR, with red in the lowest byte, then
				' green, then blue. For example, 16777215 = &HFFFFFF gives red 255, green 255
				' and blue 255. Every scheme except Neon lights uses this value for both its
				' background and its plot area.
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				' Background and plot area come from the same literal but through separate FromOle
				' calls. Color is a structure, so the two properties hold independent values, and
				' changing either number recolours only that area.
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' All fifty DataPointNColor properties are set one by one. A scheme that
				' skipped one would leave that slot at the class's initial value.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(9803263)
				' 8454143 = &H80FFFF gives blue 128, green 255 and red 255. The low FF is red, not
				' blue, because FromOle reads the lowest byte as red.
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(12451469)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(9946868)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(16757683)
				' 12632256 = &HC0C0C0 gives 192 in all three bytes. A value whose three bytes are
				' equal reads the same whichever end is taken as red.
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(12632256)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(13606911)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(16777145)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(9812223)
				' 8421504 = &H808080 gives 128 in every byte. The same value appears again as
				' point 10 of Black and Neon lights and as point 42 of Dark ambient.
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(8421504)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(7634652)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(11946419)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(4968947)
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(3768320)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(12615680)
				' 16711935 = &HFF00FF gives blue 255, green 0 and red 255. Black and Neon lights
				' use it for points 4 and 16, Pastel for point 16, Dark ambient for point 32 and
				' Blue pallete for point 17.
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(4210816)
				' 65280 = &H00FF00 sets only the green byte.
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(65280)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(13986304)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(10304767)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(8432127)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(8421376)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(16744576)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(8388863)
				' 65535 = &H00FFFF gives red 255 and green 255 with blue 0. Black and Neon lights
				' use it twice, at points 13 and 25.
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(65535)
				' 155 fits in the lowest byte, so it gives red 155 with green and blue 0.
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(155)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(6401967)
				' 16711680 = &HFF0000 sets the blue byte, because FromOle puts blue in the
				' highest of the three bytes. Read as a plain RGB hex value, the same number
				' would be red.
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(16711680)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(7405793)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(3198820)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(7237230)
				' This is the same value as point 2, so series 2 and 32 share a colour in this
				' scheme.
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(16733097)
				' 64 sets only the red byte, to 64. Black, Pastel and Neon lights use the same
				' value at point 34, and Dark ambient uses it at point 46.
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(64)
				' 60416 = 236 * 256 sets only the green byte, to 236. Red and blue stay 0.
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(60416)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(1401599)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(4194368)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(7321599)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(9539840)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(6908265)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(16777088)
				' This is the same value as point 24. 8388863 = &H8000FF gives blue 128, green 0
				' and red 255.
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(8388863)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(11047863)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(8437695)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(8421440)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(510200)
				' 255 = &H0000FF sets only the red byte.
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(255)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(52224)
				' This is the same value as point 6.
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(12632256)
				' Nothing else is set on the object after point 50 and before Add. Any property of
				' QueryGraphColorSchema not assigned in this block keeps whatever value a new
				' instance starts with.
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(5350050)
				
				' The order of the Add calls sets the order of the schemes in the collection.
				mvarQueryGraphColorSchemas.Add(item)
				
				' Office is added second.
				item = New QueryGraphColorSchema
				' Office is built in the same shape as Red Sky, with a name, the two area colours
				' and then points 1 to 50 in order.
				item.ItemName = "Office"
				' Office is the only scheme marked IsDefault. Nothing in this getter stops
				' another scheme from also being set True, so adding one would give two
				' schemes marked default.
				item.IsDefault = True
				
				' The getter itself never reads IsDefault or any other flag. The flags are only
				' stored on each scheme object for whatever code reads the collection.
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)
									
				' 14390640 = &HDB9570 gives blue 219, green 149 and red 112.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(14390640)
				' 4431359 = &H439DFF gives blue 67, green 157 and red 255.
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(4431359)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(6011524)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(6118891)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(8750463)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(7652300)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(13020746)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(4364023)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(9812068)
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(6646479)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(7587243)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(11697302)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(13613669)
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(6596856)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(13674110)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(8422615)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(9228218)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(12554920)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(14141056)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(8830202)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(14334104)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(10198752)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(10869449)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(13412538)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(14733979)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(11063291)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(14928562)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(11974888)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(12510424)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(14270412)

				' Points 21 to 42 of Office each hold a value not used by its points 1 to 20. The
				' repeats in this scheme begin only at point 43.
				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(15261366)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(13296381)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(15588556)
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(13751025)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(14151399)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(15128030)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(15854289)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(15529470)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(12419658)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(4870342)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(5946012)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(10839428)
				' Points 43, 44 and 46 to 49 repeat points 7, 8 and 10 to 13. In this scheme,
				' series that far apart get identical colours.
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(13020746)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(4364023)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(13079652)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(6646479)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(7587243)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(11697302)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(13613669)
				' This value is close to point 14 but not equal to it.
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(6597112)

				' Point 50 of Office, 6597112, exceeds point 14's 6596856 by exactly 256. That is
				' one step in the green byte, with red and blue equal.
				mvarQueryGraphColorSchemas.Add(item)

				' Assigning a New instance to item makes the following property sets go to the new
				' object. The Office object already passed to Add is not touched by them.
				item = New QueryGraphColorSchema
				' Origin sets no IsDefault or IsUserDefined, so both keep the class's initial
				' values.
				item.ItemName = "Origin"
				
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' 10845555 = &HA57D73 gives blue 165, green 125 and red 115.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(10845555)
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(13548188)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(8117206)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(8117247)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(7571133)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(7041676)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(11768201)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(14338996)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(9954271)
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(10479103)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(9149384)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(8291741)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(12690847)
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(15129804)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(11791336)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(10219519)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(10727635)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(9607340)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(13613493)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(15920356)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(13628145)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(15202815)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(12305887)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(10922939)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(14536139)
				' 16711164 = &HFEFDFC gives blue 254, green 253 and red 252. That is one, two and
				' three steps below the 255 in each byte of 16777215, the value used for this
				' scheme's background.
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(16711164)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(15465209)
				' 26763 = &H688B has no blue byte. It gives green 104 and red 139.
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(26763)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(13884138)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(12238538)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(15459041)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(7819304)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(8417129)
				' 33711 = &H83AF gives green 131 and red 175, with blue 0.
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(33711)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(15462134)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(13565914)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(10911091)
				' Points 38, 39, 42 to 45 and 47 to 50 repeat points 2, 3, 6 to 9 and 11 to
				' 14.
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(13548188)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(8117206)
				' This differs from point 4 only in the green byte: 8117247 - 8115711 = 1536 =
				' 6 * 256, a green difference of 6.
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(8115711)

				' This differs from point 5 only in the green byte: 7571389 - 7571133 = 256, a
				' green difference of 1.
				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(7571389)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(7041676)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(11768201)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(14338996)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(9954271)
				' This differs from point 10 only in the green byte: 10479103 - 10478079 =
				' 1024 = 4 * 256, a green difference of 4.
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(10478079)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(9149384)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(8291741)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(12690847)
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(15129804)

				mvarQueryGraphColorSchemas.Add(item)

				item = New QueryGraphColorSchema
				' Metro follows the same pattern: a name, the white areas, then fifty points set
				' in index order before Add.
				item.ItemName = "Metro"
				
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' 3724155 = &H38D37B gives blue 56, green 211 and red 123.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(3724155)
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(8066543)
				' 47871 = &HBAFF has no blue byte. It gives green 186 and red 255.
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(47871)
				' 14593536 = &HDEAE00 gives blue 222, green 174 and red 0.
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(14593536)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(13535859)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(10269205)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(5626254)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(9320177)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(2409727)
				' 16762883 = &HFFC803 gives blue 255, green 200 and red 3.
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(16762883)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(14131341)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(12112409)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(10573811)
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(4771583)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(16764967)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(14726823)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(13362729)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(9430709)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(11827445)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(7133439)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(16767051)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(15322306)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(13888073)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(11333064)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(13015543)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(9495039)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(16769135)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(15917787)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(14413417)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(13235163)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(14138106)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(12184575)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(16771241)
				' 16776181 = &HFFFBF5 gives blue 255, green 251 and red 245, within ten steps of
				' the 16777215 background in every byte.
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(16776181)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(14938761)
				' Points 36 to 47 repeat points 1 to 12 in the same order.
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(3724155)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(8066543)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(47871)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(14593536)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(13535859)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(10269205)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(5626254)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(9320177)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(2409727)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(16762883)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(14131341)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(12112409)
				' This is the only one of points 36 to 50 that does not repeat an earlier
				' point. Points 49 and 50 repeat points 13 and 14.
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(14082209)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(10573811)
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(4771583)

				mvarQueryGraphColorSchemas.Add(item)
				
				item = New QueryGraphColorSchema
				' Black is an independent copy of its colours. Its points 9, 10 and 15 to 50
				' hold the same values as Red Sky, but each scheme sets its own values, so
				' editing one list does not change the other.
				item.ItemName = "Black"
									
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' FromOle(0) gives red 0, green 0 and blue 0.
				item.DataPoint1Color = 	System.Drawing.ColorTranslator.FromOle(0)
				' 8454016 = &H80FF80 gives blue 128, green 255 and red 128. Pastel and Neon lights
				' use the same value for point 2.
				item.DataPoint2Color = 	System.Drawing.ColorTranslator.FromOle(8454016)
				item.DataPoint3Color = 	System.Drawing.ColorTranslator.FromOle(16777088)
				item.DataPoint4Color = 	System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint5Color = 	System.Drawing.ColorTranslator.FromOle(8454143)
				' 4259584 = &H40FF00 gives blue 64, green 255 and red 0. Black sets the same value
				' again at point 14.
				item.DataPoint6Color = 	System.Drawing.ColorTranslator.FromOle(4259584)
				' This is the same value Black uses for point 28, so points 7 and 28 of this
				' scheme are identical.
				item.DataPoint7Color = 	System.Drawing.ColorTranslator.FromOle(16711680)
				item.DataPoint8Color = 	System.Drawing.ColorTranslator.FromOle(5171697)
				item.DataPoint9Color = 	System.Drawing.ColorTranslator.FromOle(9812223)
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(8421504)

				' 16776960 = &HFFFF00 gives blue 255, green 255 and red 0. Pastel uses it at point
				' 11 and Blue pallete at point 27.
				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(16776960)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(16711808)
				' This value repeats at point 25 of this scheme, so points 13 and 25 are identical
				' here.
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(65535)
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(4259584)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(12615680)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(4210816)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(65280)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(13986304)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(10304767)

				' Points 21 to 50 match Red Sky value for value. A change meant for every
				' scheme sharing this run has to be repeated in Red Sky, Black and Neon
				' lights.
				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(8432127)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(8421376)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(16744576)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(8388863)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(65535)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(155)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(6401967)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(16711680)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(7405793)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(3198820)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(7237230)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(16733097)
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(64)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(60416)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(1401599)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(4194368)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(7321599)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(9539840)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(6908265)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(16777088)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(8388863)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(11047863)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(8437695)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(8421440)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(510200)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(255)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(52224)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(12632256)
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(5350050)
				
				mvarQueryGraphColorSchemas.Add(item)
				
				item = New QueryGraphColorSchema
				' The name is kept exactly as written, and it is the text callers see in
				' ItemName.
				item.ItemName = "Green leafs"
									
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' 9680787 = &H93B793 gives blue 147, green 183 and red 147, with red and blue
				' equal.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(9680787)
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(8963327)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(14077869)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(9760753)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(9750478)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(11908847)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(7303167)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(10485663)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(12639224)
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(16750591)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(14211288)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(16745604)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(10354687)
				' 56797 = &HDDDD gives green 221 and red 221, with blue 0.
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(56797)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(12500604)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(13012223)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(16034664)
				' 13992 = 54 * 256 + 168 gives green 54 and red 168, with blue 0.
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(13992)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(11454975)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(12123869)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(8437759)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(3289701)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(10855889)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(5636095)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(10461183)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(16755370)
				' 444610 = &H06C8C2 gives blue 6, green 200 and red 194.
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(444610)
				' 206 sets only the red byte, to 206.
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(206)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(12632256)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(12629761)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(9830399)
				' This is the same value as point 14.
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(56797)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(15767494)
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(6711039)
				' 12451469 is the value Red Sky uses for point 3. The two schemes hold it in
				' separate literals.
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(12451469)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(13435326)
				' This is the same value as point 29.
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(12632256)
				' 8454143 is the value Red Sky uses for point 2. Neither literal follows the other
				' when edited.
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(9661912)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(6908265)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(13619102)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(914145)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(12684456)
				' 8421440 is also point 45 in Red Sky, Black and Neon lights and point 48 in Blue
				' pallete. Each block keeps its own copy.
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(8421440)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(10079436)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(9948159)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(14276864)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(16766463)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(13025001)
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(9176060)
				
				mvarQueryGraphColorSchemas.Add(item)
				
				item = New QueryGraphColorSchema
				' Pastel point 1 is 8421631 = &H8080FF, which gives red 255, green 128 and
				' blue 128.
				item.ItemName = "Pastel"
									
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(8421631)
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(8454016)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(16777088)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(12615935)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(8453888)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(16744448)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(16728319)
				' 255 sets only the red byte. The same value is point 47 in Red Sky, Black and
				' Neon lights.
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(255)
				' 65408 = 255 * 256 + 128 gives green 255 and red 128, with blue 0. Dark ambient
				' uses it for point 8.
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(65408)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(16776960)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(12615808)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(65535)
				' Points 14 to 18 of Pastel hold the same values as points 14 to 18 of Black, each
				' set by its own literal here.
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(4259584)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(12615680)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(4210816)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(65280)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(8404992)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(4194432)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(4227327)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(8421376)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(16744576)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(8388863)
				' 128 sets only the red byte, to 128. Dark ambient uses it for point 43.
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(128)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(155)
				' 32768 = 128 * 256 sets only the green byte, to 128.
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(32768)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(16711680)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(8388736)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(33023)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(4227072)
				' 10485760 = 160 * 65536 sets only the blue byte, to 160. Blue pallete uses it at
				' point 4 and Dark ambient at point 16.
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(10485760)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(16711808)
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(64)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(16384)
				' 8388608 = 128 * 65536 sets only the blue byte, to 128.
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(8388608)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(4194368)
				' 16512 = 64 * 256 + 128 gives green 64 and red 128.
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(16512)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(4210688)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(6908265)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(4194304)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(8388672)
				' FromOle(1) gives red 1, green 0 and blue 0. This differs from 0 by one step
				' in the red byte.
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(1)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(4227200)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(8421440)
				' This is the same value as point 37.
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(4194368)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(32896)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(52224)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(12632256)
				' This is the same value as point 44.
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(4227200)

				' After this Add the collection holds seven schemes, in the order the blocks
				' appear above.
				mvarQueryGraphColorSchemas.Add(item)
				
				item = New QueryGraphColorSchema
				' The name is kept exactly as written, and it is the text callers see in
				' ItemName.
				item.ItemName = "Blue pallete"

				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' 16744448 = &HFF8000 gives blue 255, green 128 and red 0. Pastel sets the same
				' value for point 7.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(16744448)
				' 16624384 = &HFDAB00 gives blue 253, green 171 and red 0.
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(16624384)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(16744576)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(10485760)
				' 6553600 = 100 * 65536 sets only the blue byte, to 100.
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(6553600)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(8454016)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(56687)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(65280)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(32768)
				' 25088 = 98 * 256 sets only the green byte, to 98.
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(25088)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(8421631)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(255)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(4868757)
				' 145 sets only the red byte. Point 15 below uses 119 in the same way.
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(145)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(119)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(16744703)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(8388863)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(16711808)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(7798929)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(65535)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(6198015)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(31218)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(20123)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(16777119)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(16776960)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(13986304)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(13369344)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(8388608)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(12615935)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(12877243)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(7536870)
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(13959381)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(9896087)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(12632256)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(11316396)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(8618883)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(6052956)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(5853793)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(9631230)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(3997695)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(522440)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(450473)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(47545)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(14474426)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(12763781)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(8421440)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(7637827)
				' 7170102 is also the value Dark ambient sets for its point 50.
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(7170102)

				mvarQueryGraphColorSchemas.Add(item)
				
				item = New QueryGraphColorSchema
				' Dark ambient uses the same white background and plot area as most of the
				' other schemes.
				item.ItemName = "Dark ambient"
				
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16777215)
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16777215)

				' 8421631 = &H8080FF gives red 255 and green and blue 128. Pastel uses it for
				' point 1 and Blue pallete for point 11.
				item.DataPoint1Color = System.Drawing.ColorTranslator.FromOle(8421631)
				item.DataPoint2Color = System.Drawing.ColorTranslator.FromOle(65535)
				item.DataPoint3Color = System.Drawing.ColorTranslator.FromOle(65280)
				item.DataPoint4Color = System.Drawing.ColorTranslator.FromOle(4227072)
				item.DataPoint5Color = System.Drawing.ColorTranslator.FromOle(8388608)
				item.DataPoint6Color = System.Drawing.ColorTranslator.FromOle(12632256)
				item.DataPoint7Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint8Color = System.Drawing.ColorTranslator.FromOle(65408)
				item.DataPoint9Color = System.Drawing.ColorTranslator.FromOle(8421376)
				' 16711680 sets only the blue byte, to 255.
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(16711680)

				' 9764864 = 149 * 65536 sets only the blue byte, to 149.
				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(9764864)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(6422626)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(8454016)
				' 3860480 = &H3AE800 gives blue 58, green 232 and red 0.
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(3860480)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(8404992)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(10485760)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(4194368)
				' Point 18 is 16777215, the same value this scheme uses for its background and
				' plot area.
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(16777215)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(8453888)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(16776960)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(16744576)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(8388736)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(8388672)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(16777088)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(12615680)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(5505192)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(16711808)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(16756834)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(12615808)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(8388863)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(12615935)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(16744703)
				' 255 sets only the red byte. Point 43 below uses 128 and point 46 uses 64 in the
				' same way.
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(255)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(4227327)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(32768)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(4210688)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(8421440)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(4210816)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(33023)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(16384)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(8421504)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(128)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(16512)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(4227200)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(64)
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(32896)
				' FromOle(1) gives red 1, green 0 and blue 0.
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(1)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(10066253)
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(7170102)

				' Dark ambient becomes the ninth scheme, just before Neon lights.
				mvarQueryGraphColorSchemas.Add(item)
				
				' Neon lights is built like Black except for point 1 and the two area colours.
				item = New QueryGraphColorSchema
				' Neon lights matches Black for points 2 to 50. It differs only in point 1 and
				' in its background and plot area colour.
				item.ItemName = "Neon lights"
								
				' This is the only scheme whose background and plot area are not 16777215.
				' Both use 16703702, which FromOle splits into red, green and blue bytes in
				' the same way.
				item.BackgroundColor = System.Drawing.ColorTranslator.FromOle(16703702)
				' 16703702 = &HFEE0D6 gives blue 254, green 224 and red 214 for both the
				' background and the plot area.
				item.PlotAreaColor = System.Drawing.ColorTranslator.FromOle(16703702)
				
				' Point 1 is 255 (pure red), where Black uses 0.
				item.DataPoint1Color = 	System.Drawing.ColorTranslator.FromOle(255)
				item.DataPoint2Color = 	System.Drawing.ColorTranslator.FromOle(8454016)
				item.DataPoint3Color = 	System.Drawing.ColorTranslator.FromOle(16777088)
				item.DataPoint4Color = 	System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint5Color = 	System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint6Color = 	System.Drawing.ColorTranslator.FromOle(4259584)
				item.DataPoint7Color = 	System.Drawing.ColorTranslator.FromOle(16711680)
				item.DataPoint8Color = 	System.Drawing.ColorTranslator.FromOle(5171697)
				item.DataPoint9Color = 	System.Drawing.ColorTranslator.FromOle(9812223)
				item.DataPoint10Color = System.Drawing.ColorTranslator.FromOle(8421504)

				item.DataPoint11Color = System.Drawing.ColorTranslator.FromOle(16776960)
				item.DataPoint12Color = System.Drawing.ColorTranslator.FromOle(16711808)
				item.DataPoint13Color = System.Drawing.ColorTranslator.FromOle(65535)
				' Several values repeat inside Neon lights. Points 4 and 16, 6 and 14, 5 and 32, 7
				' and 28, 13 and 25, and 3 and 41 are each pairs with equal values.
				item.DataPoint14Color = System.Drawing.ColorTranslator.FromOle(4259584)
				item.DataPoint15Color = System.Drawing.ColorTranslator.FromOle(12615680)
				item.DataPoint16Color = System.Drawing.ColorTranslator.FromOle(16711935)
				item.DataPoint17Color = System.Drawing.ColorTranslator.FromOle(4210816)
				item.DataPoint18Color = System.Drawing.ColorTranslator.FromOle(65280)
				item.DataPoint19Color = System.Drawing.ColorTranslator.FromOle(13986304)
				item.DataPoint20Color = System.Drawing.ColorTranslator.FromOle(10304767)

				item.DataPoint21Color = System.Drawing.ColorTranslator.FromOle(8432127)
				item.DataPoint22Color = System.Drawing.ColorTranslator.FromOle(8421376)
				item.DataPoint23Color = System.Drawing.ColorTranslator.FromOle(16744576)
				item.DataPoint24Color = System.Drawing.ColorTranslator.FromOle(8388863)
				item.DataPoint25Color = System.Drawing.ColorTranslator.FromOle(65535)
				item.DataPoint26Color = System.Drawing.ColorTranslator.FromOle(155)
				item.DataPoint27Color = System.Drawing.ColorTranslator.FromOle(6401967)
				item.DataPoint28Color = System.Drawing.ColorTranslator.FromOle(16711680)
				item.DataPoint29Color = System.Drawing.ColorTranslator.FromOle(7405793)
				item.DataPoint30Color = System.Drawing.ColorTranslator.FromOle(3198820)

				item.DataPoint31Color = System.Drawing.ColorTranslator.FromOle(7237230)
				item.DataPoint32Color = System.Drawing.ColorTranslator.FromOle(8454143)
				item.DataPoint33Color = System.Drawing.ColorTranslator.FromOle(16733097)
				item.DataPoint34Color = System.Drawing.ColorTranslator.FromOle(64)
				item.DataPoint35Color = System.Drawing.ColorTranslator.FromOle(60416)
				item.DataPoint36Color = System.Drawing.ColorTranslator.FromOle(1401599)
				item.DataPoint37Color = System.Drawing.ColorTranslator.FromOle(4194368)
				item.DataPoint38Color = System.Drawing.ColorTranslator.FromOle(7321599)
				item.DataPoint39Color = System.Drawing.ColorTranslator.FromOle(9539840)
				item.DataPoint40Color = System.Drawing.ColorTranslator.FromOle(6908265)

				item.DataPoint41Color = System.Drawing.ColorTranslator.FromOle(16777088)
				item.DataPoint42Color = System.Drawing.ColorTranslator.FromOle(8388863)
				item.DataPoint43Color = System.Drawing.ColorTranslator.FromOle(11047863)
				item.DataPoint44Color = System.Drawing.ColorTranslator.FromOle(8437695)
				item.DataPoint45Color = System.Drawing.ColorTranslator.FromOle(8421440)
				item.DataPoint46Color = System.Drawing.ColorTranslator.FromOle(510200)
				' Point 47 is 255, the same value as point 1 of this scheme, so the first and
				' forty-seventh colours here are identical.
				item.DataPoint47Color = System.Drawing.ColorTranslator.FromOle(255)
				item.DataPoint48Color = System.Drawing.ColorTranslator.FromOle(52224)
				item.DataPoint49Color = System.Drawing.ColorTranslator.FromOle(12632256)
				' Point 50 is the last colour set before Add. If the collection were emptied
				' later, the next read of the property would build this scheme again with these
				' same literals.
				item.DataPoint50Color = System.Drawing.ColorTranslator.FromOle(5350050)
				
				' Neon lights is added last, as the tenth scheme. Any new built-in scheme
				' added after it appears at the end of the collection.
				mvarQueryGraphColorSchemas.Add(item)
			End If

			' The collection is returned whether it was just filled or already held items.
			' Both the first read and every later read reach this line.
			Return mvarQueryGraphColorSchemas
		End Get
	End Property
	
#End Region

End Class
