' Fills the form's 32-pixel image list from icon files embedded in the running assembly, adding
' each one with alpha support. PrepareIcons32 first empties the list and fixes its colour depth
' and size. Then, for each resource name, it opens the stream, builds an Icon, passes the icon and
' ImageList32 to GarroTix.Common.AlphaImagelist.AddFromImage, and disposes the icon. ImageList32
' is the only state it touches, and the fixed order of the resource names decides where each image
' sits in that list. The method is in the form's initialize region, so it is expected to run
' before any control draws from ImageList32.
Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
	Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Fields "

#Region " Controls "

#End Region ' Controls

#End Region ' Fields

#Region " Methods "

#Region " Initialize form "

#Region " Prepare image collection "

	''' <summary>
	''' Rebuilds ImageList32 from scratch on every call, so a second call gives the same contents
	''' instead of a doubled list. Images are added in the exact order of the resource names below.
	''' If each AddFromImage call appends one image, the first name is index 0 and each later name
	''' takes the next index, so inserting, removing or moving an entry shifts every index after it.
	''' There is no error handling, so the first failure stops the method and leaves the list partly
	''' filled.
	''' </summary>
	Private Sub PrepareIcons32()
		' The list must start empty so that the position count begins at zero rather than after
		' images left from an earlier run.
		ImageList32.Images.Clear()
		' ColorDepth and ImageSize are set before any image is added because changing either on a
		' WinForms ImageList recreates its handle and drops the images already in it. Setting them
		' later would empty the list. A 32-bit depth keeps the icons' alpha channel instead of
		' flattening it.
		ImageList32.ColorDepth = ColorDepth.Depth32Bit
		' The cell size applies to the whole list, so every icon is shown in one 32 by 32 cell
		' whatever frame sizes its .ico file holds.
		ImageList32.ImageSize = New System.Drawing.Size(32, 32)
		' Resources are read from the assembly that contains this code, so each name below must be
		' a resource embedded in that same assembly. Names are matched exactly and
		' case-sensitively, and these names carry no namespace prefix.
		Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
		' GetManifestResourceStream returns Nothing for a name that is not embedded, and building
		' an Icon from Nothing throws. A misspelled or removed resource therefore stops the method
		' at that entry, and every icon after it is missing from the list. CubePlayerIcon.ico here
		' is the first image, index 0.
		Dim stream As System.IO.Stream = assembly.GetManifestResourceStream("CubePlayerIcon.ico")
		Dim icon As System.Drawing.Icon = New System.Drawing.Icon(stream)
		' The list is filled through this helper, which receives both the icon and the target
		' list, not through ImageList32.Images.Add directly.
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		' The Icon is disposed as soon as AddFromImage returns, so the helper must not use that
		' instance afterwards. Only one Icon object is alive at any point while the method runs.
		icon.Dispose()
		' Every later entry repeats the same four steps and reuses the stream and icon variables.
		' New32.ico takes index 1 here, OpenFolder32.ico index 2, and so on down the list.
		stream = assembly.GetManifestResourceStream("New32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("OpenFolder32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Save32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SaveAs32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SendMail32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Print32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Export32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Close32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' Counting from the top, Run32.ico takes index 9, Cube32.ico 10 and Dashboard32.ico 11.
		' The blank lines between blocks only group the code and have no effect on the indices.
		stream = assembly.GetManifestResourceStream("Run32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Cube32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Dashboard32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()


		' Designer32.ico is index 12. Editor321.ico here and XEditor321.ico at the end are
		' resource names exactly as embedded, and they must keep that spelling for the lookup to
		' succeed.
		stream = assembly.GetManifestResourceStream("Designer32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Editor321.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Document32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Layout32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("ReportGroup32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		' ABCAnalysis.ico, Workspace.ico and Repository.ico have no 32 suffix but go into the same
		' 32 by 32 list, at indices 17, 18 and 19.
		stream = assembly.GetManifestResourceStream("ABCAnalysis.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Workspace.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Repository.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' DynamicDocument32.ico is index 20 and StaticReports.ico index 21.
		stream = assembly.GetManifestResourceStream("DynamicDocument32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("StaticReports.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		' CubePlayerIcon32.ico is a different resource from the CubePlayerIcon.ico loaded first,
		' so the list holds both: this one at index 22 and the other at index 0.
		stream = assembly.GetManifestResourceStream("CubePlayerIcon32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SaveStaticReport32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("AttachmentCubePlayer32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("AttachmentExcel32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("AttachmentReportFile32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		' PrintPreview32.ico takes index 27 and PageSetup32.ico index 28, still assuming one image
		' per AddFromImage call as counted from the top.
		stream = assembly.GetManifestResourceStream("PrintPreview32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("PageSetup32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Picture32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("ExportExcel32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("ExportReportServer32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Paste32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Find32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Refresh32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		' The run from PartialView32.ico to Subtotals32.ico covers indices 35 through 47, thirteen
		' entries in a row. Adding an entry inside this run moves every later image, up to
		' XEditor321.ico, by one place.
		stream = assembly.GetManifestResourceStream("PartialView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SimpleView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("FullView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("NormalView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SumsView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("PercentInSetView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("PercentInSeriesView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("MaxMinView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("DifferenceView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("AverageView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("RankView32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Exceptions32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Subtotals32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' RemoveMembers.ico (index 48) and OrganizeMembers.ico (index 49) have no 32 suffix but
		' share the 32 by 32 cells set above.
		stream = assembly.GetManifestResourceStream("RemoveMembers.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("OrganizeMembers.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' SwapAxes32.ico through SetFunctionColumn32.ico fill indices 50 through 55, six entries
		' in the order written.
		stream = assembly.GetManifestResourceStream("SwapAxes32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("EnumerateRowAxis32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("EnumerateColumnAxis32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("EnumerateBothAxis32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SetFunctionRow32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SetFunctionColumn32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' DDGenerator.ico is index 56 and SRGenerator.ico index 57. Both are taken by the exact
		' names shown.
		stream = assembly.GetManifestResourceStream("DDGenerator.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("SRGenerator.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' First32.ico, Previous32.ico, Next32.ico and Last32.ico follow each other at indices 58,
		' 59, 60 and 61.
		stream = assembly.GetManifestResourceStream("First32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Previous32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Next32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Last32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' Column.ico, Line.ico, Pie.ico, Bar.ico and Area.ico take indices 62 through 66 in that
		' order, though none of them has a 32 suffix.
		stream = assembly.GetManifestResourceStream("Column.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Line.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Pie.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Bar.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Area.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' ChangeOrientation32.ico is index 67. Radar32.ico through StackedColumn32.ico then fill
		' indices 68 through 72.
		stream = assembly.GetManifestResourceStream("ChangeOrientation32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Radar32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Polar32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("Doughnut32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("StackedBar32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("StackedColumn32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		' NewWindow32.ico is index 73. The entries after it run from AddGroup32.ico at 74 to
		' RemovePanel32.ico at 77.
		stream = assembly.GetManifestResourceStream("NewWindow32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("AddGroup32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("AddPanel32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
		stream = assembly.GetManifestResourceStream("RemoveGroup32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("RemovePanel32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' GraphMeasure32.ico through GraphSchema32.ico fill indices 78 through 81, four entries in
		' the order written.
		stream = assembly.GetManifestResourceStream("GraphMeasure32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()


		stream = assembly.GetManifestResourceStream("GraphReset32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("GraphSettings32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("GraphSchema32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' AddCubeDimension32.ico through ShowMe32.ico fill indices 82 through 89, with
		' Import32.ico at 86.
		stream = assembly.GetManifestResourceStream("AddCubeDimension32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Clear32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("DesignerSettings32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("TableSettings32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("Import32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("CopyTable32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("CopyGraph32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		stream = assembly.GetManifestResourceStream("ShowMe32.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()

		' XEditor321.ico is the last entry, at index 90, which makes 91 images in total when each
		' call adds one. A new icon added after this block takes index 91 without changing any
		' existing index.
		stream = assembly.GetManifestResourceStream("XEditor321.ico")
		icon = New System.Drawing.Icon(stream)
		GarroTix.Common.AlphaImagelist.AddFromImage(icon, ImageList32)
		icon.Dispose()
	End Sub

#End Region ' Prepare image collection

#End Region ' Initialize form

#End Region ' Methods

End Class

End Namespace
