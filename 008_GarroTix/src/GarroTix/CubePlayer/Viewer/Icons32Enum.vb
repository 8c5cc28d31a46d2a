' Declares assembly-private named constants for icons, one per member. None has an explicit value,
' so each takes the next integer from zero in declaration order, and its position alone fixes its
' number.
Namespace GarroTix.CubePlayer.Viewer
Friend Enum Icons32Enum
   CubePlayerIcon
   New32
   OpenFolder32
   Save32
   SaveAs32
   SendMail32
   Print32
   Export32
   Close32
      
   ''' <summary>
   ''' Run32 is 9, because the nine members above take 0 through 8; blank lines between groups do
   ''' not affect the numbering.
   ''' </summary>
   Run32
   Cube32
   Dashboard32
   Designer32
   Editor321
   Document32
   Layout32
   ReportGroup32
   ABCAnalysis
   Workspace
   Repository
      
   DynamicDocument32
   StaticReports
   CubePlayerIcon32
   SaveStaticReport32

   AttachmentCubePlayer32
   AttachmentExcel32
   AttachmentReportFile32

   PrintPreview32
   PageSetup32

   Picture32

   ExportExcel32
   ExportReportServer32

   Paste32

   Find32
   Refresh32

   PartialView32 
   SimpleView32
   FullView32

   NormalView32 
   SumsView32 
   PercentInSetView32 
   PercentInSeriesView32 
   MaxMinView32 
   DifferenceView32 
   AverageView32 
   RankView32
      
   Exceptions32 
   Subtotals32 
   RemoveMembers
   OrganizeMembers

   SwapAxes32
   EnumerateRowAxis32
   EnumerateColumnAxis32
   EnumerateBothAxis32

   SetFunctionRow32
   SetFunctionColumn32
   DDGenerator
   SRGenerator

   First32
   Previous32
   Next32
   Last32

   Column
   Line
   Pie
   Bar
   Area

   ChangeOrientation32
   Radar
   Polar
   Doughnut
   StackedBar
   StackedColumn

   NewWindow

   AddGroup
   AddPanel
   RemoveGroup
   RemovePanel

   GraphMeasure
   GraphReset
   GraphSettings
   GraphSchema
   AddCubeDimension

   Clear
   DesignerSettings
   TableSettings

   Import32
   CopyTable32
   CopyGraph32

   ShowMe32
   ''' <summary>
   ''' As the last member, XEditor321 has the highest value. Adding members after it leaves existing
   ''' values unchanged, while inserting one above shifts every later value by one.
   ''' </summary>
   XEditor321
End Enum
End Namespace
