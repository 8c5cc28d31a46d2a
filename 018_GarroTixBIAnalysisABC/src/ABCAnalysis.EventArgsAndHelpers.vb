Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Resources
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.BIAnalysis.Analysis.Base
Imports GarroTix.BIAnalysis.Analysis
Imports System.Windows.Forms
Imports GarroTix.Common

#Region "ABC Interfaces"

#Region "ClickEventArgs/DragEventArgs/MouseEventArgs"

''' -<CodeScope>
Public Class SuperNodeClickEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Keeps the node, its bounds and the click point together so handlers need not hit-test again.
    ''' </summary>
    Public Sub New(MySuperNode As ABCAnalysisNode, MyBounds As Rectangle, MyPoint As Point)
        Me.mvarSuperNode = MySuperNode
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub

    Private mvarSuperNode As ABCAnalysisNode
    ''' <summary>
    ''' returns the level associated with the column being clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNode() As ABCAnalysisNode
        Get
            Return Me.mvarSuperNode
        End Get
    End Property
    Private mvarBounds As Rectangle
    ''' <summary>
    ''' returns the Bounds of the clicked column within the level's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return Me.mvarBounds
        End Get
    End Property

    Private mvarPoint As Point
    ''' <summary>
    ''' returns the point of the column I clicked in the entire chart area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNodePoint() As Point
        Get
            Return Me.mvarPoint
        End Get
    End Property
End Class

''' -<CodeScope>
Public Class SuperLevelClickEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Keeps the level, its bounds and the click point together so handlers need not hit-test
    ''' again.
    ''' </summary>
    Public Sub New(MySuperLevel As ABCAnalysisLevel, MyBounds As Rectangle, MyPoint As Point)
        Me.mvarSuperLevel = MySuperLevel
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub

    Private mvarSuperLevel As ABCAnalysisLevel
    ''' <summary>
    ''' returns the level associated with the column being clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperLevel() As ABCAnalysisLevel
        Get
            Return Me.mvarSuperLevel
        End Get
    End Property
    Private mvarBounds As Rectangle
    ''' <summary>
    ''' returns the Bounds of the clicked column within the level's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return Me.mvarBounds
        End Get
    End Property

    Private mvarPoint As Point
    ''' <summary>
    ''' returns the point of the column I clicked in the entire chart area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperLevelPoint() As Point
        Get
            Return Me.mvarPoint
        End Get
    End Property
End Class

''' -<CodeScope>
Public Class SuperNodeDragEventArgs
    Inherits DragEventArgs

    Public Sub New(e As DragEventArgs, MySuperNode As ABCAnalysisNode, MyBounds As Rectangle, MyPoint As Point)
        ' Builds a separate event object from e's values. An Effect set on this object is not
        ' written back to e.
        MyBase.New(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
        Me.mvarSuperNode = MySuperNode
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub
    Private mvarSuperNode As ABCAnalysisNode
    ''' <summary>
    ''' returns the level associated with the column being clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNode() As ABCAnalysisNode
        Get
            Return Me.mvarSuperNode
        End Get
    End Property
    Private mvarBounds As Rectangle
    ''' <summary>
    ''' returns the Bounds of the clicked column within the level's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return Me.mvarBounds
        End Get
    End Property

    Private mvarPoint As Point
    ''' <summary>
    ''' returns the point of the column I clicked in the entire chart area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNodePoint() As Point
        Get
            Return Me.mvarPoint
        End Get
    End Property
End Class

''' -<CodeScope>
Public Class SuperNodeMouseEventArgs
    Inherits MouseEventArgs

    Public Sub New(e As MouseEventArgs, MySuperNode As ABCAnalysisNode, MyBounds As Rectangle, MyPoint As Point)
        ' Copies button, clicks, position and wheel delta from e, so handlers see the same mouse
        ' state plus the node.
        MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        Me.mvarSuperNode = MySuperNode
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub
    Public Sub New(MyButton As MouseButtons, MyClicks As Integer, MyX As Integer, MyY As Integer, MyDelta As Integer, MySuperNode As ABCAnalysisNode, MyBounds As Rectangle, MyPoint As Point)
        ' For raising the event without an original MouseEventArgs, e.g. when the control makes up
        ' a click.
        MyBase.New(MyButton, MyClicks, MyX, MyY, MyDelta)
        Me.mvarSuperNode = MySuperNode
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub

    Private mvarSuperNode As ABCAnalysisNode
    ''' <summary>
    ''' returns the level associated with the column being clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNode() As ABCAnalysisNode
        Get
            Return Me.mvarSuperNode
        End Get
    End Property
    Private mvarBounds As Rectangle
    ''' <summary>
    ''' returns the Bounds of the clicked column within the level's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return Me.mvarBounds
        End Get
    End Property

    Private mvarPoint As Point
    ''' <summary>
    ''' returns the point of the column I clicked in the entire chart area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNodePoint() As Point
        Get
            Return Me.mvarPoint
        End Get
    End Property
End Class

''' -<CodeScope>
Public Class SuperLevelDragEventArgs
    Inherits DragEventArgs

    Public Sub New(e As DragEventArgs, MySuperLevel As ABCAnalysisLevel, MyBounds As Rectangle, MyPoint As Point)
        ' Builds a separate event object from e's values. An Effect set on this object is not
        ' written back to e.
        MyBase.New(e.Data, e.KeyState, e.X, e.Y, e.AllowedEffect, e.Effect)
        Me.mvarSuperLevel = MySuperLevel
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub
    Private mvarSuperLevel As ABCAnalysisLevel
    ''' <summary>
    ''' returns the level associated with the column being clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperLevel() As ABCAnalysisLevel
        Get
            Return Me.mvarSuperLevel
        End Get
    End Property
    Private mvarBounds As Rectangle
    ''' <summary>
    ''' returns the Bounds of the clicked column within the level's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return Me.mvarBounds
        End Get
    End Property

    Private mvarPoint As Point
    ''' <summary>
    ''' returns the point of the column I clicked in the entire chart area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperNodePoint() As Point
        Get
            Return Me.mvarPoint
        End Get
    End Property
End Class

''' -<CodeScope>
Public Class SuperLevelMouseEventArgs
    Inherits MouseEventArgs

    Public Sub New(e As MouseEventArgs, MySuperLevel As ABCAnalysisLevel, MyBounds As Rectangle, MyPoint As Point)
        ' Copies button, clicks, position and wheel delta from e, so handlers see the same mouse
        ' state plus the level.
        MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        Me.mvarSuperLevel = MySuperLevel
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint

    End Sub
    Public Sub New(MyButton As MouseButtons, MyClicks As Integer, MyX As Integer, MyY As Integer, MyDelta As Integer, MySuperLevel As ABCAnalysisLevel, MyBounds As Rectangle, MyPoint As Point)
        ' For raising the event without an original MouseEventArgs, e.g. when the control makes up
        ' a click.
        MyBase.New(MyButton, MyClicks, MyX, MyY, MyDelta)
        Me.mvarSuperLevel = MySuperLevel
        Me.mvarBounds = MyBounds
        Me.mvarPoint = MyPoint
    End Sub

    Private mvarSuperLevel As ABCAnalysisLevel
    ''' <summary>
    ''' returns the level associated with the column being clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperLevel() As ABCAnalysisLevel
        Get
            Return Me.mvarSuperLevel
        End Get
    End Property
    Private mvarBounds As Rectangle
    ''' <summary>
    ''' returns the Bounds of the clicked column within the level's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return Me.mvarBounds
        End Get
    End Property

    Private mvarPoint As Point
    ''' <summary>
    ''' returns the point of the column I clicked in the entire chart area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SuperLevelPoint() As Point
        Get
            Return Me.mvarPoint
        End Get
    End Property
End Class

#End Region

''' -<CodeScope>
Public Class ABCAnalysisTableCell
    Inherits ABCAnalysisBaseObject

#Region "Data Fields"
    ''' <summary>
    ''' Raw numeric value; FormattedValue holds the separate display text, and setting one does not
    ''' update the other.
    ''' </summary>
    Private mvarValue As Double = 0
    ''' <summary>
    ''' Stored as given. Nothing here scales it or keeps it in step with FormattedPercentage.
    ''' </summary>
    Private mvarPercentage As Double = 0
    ''' <summary>
    ''' The formatted texts start as "0" and "0%", so a cell never filled from the cube still shows
    ''' zero and not a blank.
    ''' </summary>
    Private mvarFormattedValue As String = "0"
    Private mvarFormattedPercentage As String = "0%"
#End Region

#Region "            '--------------------= Methods =--------------------'                        "

    ''' <summary>
    ''' The copy gets its own value, percentage, both formatted strings, caption and segment type.
    ''' Later changes to either cell do not affect the other.
    ''' </summary>
    Public Function Clone() As ABCAnalysisTableCell

        Dim objResult As New ABCAnalysisTableCell()
        objResult.mvarValue = Me.mvarValue
        objResult.mvarPercentage = Me.mvarPercentage
        objResult.mvarFormattedValue = Me.mvarFormattedValue
        objResult.mvarFormattedPercentage = Me.mvarFormattedPercentage
        objResult.mvarCaption = Me.mvarCaption
        objResult.mvarSegmentType = Me.mvarSegmentType

        Clone = objResult

    End Function

#End Region

#Region "            '--------------------= Properties=--------------------'                        "

    Private mvarCaption As String = String.Empty
    Private mvarLevel As Level
    ''' <summary>
    ''' ABCSegment_None until the analysis assigns a segment.
    ''' </summary>
    Private mvarSegmentType As ABCSegmentTypeEnum = ABCSegmentTypeEnum.ABCSegment_None
    ''' <summary>
    ''' returns the type of segment this cell is associated with: A, B, C, D, E, F, Undefined (Total to the left)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SegmentType() As ABCSegmentTypeEnum
        Set(value As ABCSegmentTypeEnum)
            mvarSegmentType = value
        End Set
        Get
            Return mvarSegmentType
        End Get
    End Property
    ''' <summary>
    ''' Returns the ModuleName =Class Name + Full Namespace.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' Uses the runtime type, so a derived class reports its own full name.
            Return Me.GetType().FullName
        End Get
    End Property
    ''' <summary>
    ''' Get/Set the object's caption.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Caption() As String
        Get
            Return Me.mvarCaption
        End Get
        Set(value As String)
            Me.mvarCaption = value
        End Set
    End Property

    ''' -<CodeScope>
    Friend Property Level() As Level
        Get
            Return mvarLevel
        End Get
        Set(value As Level)
            mvarLevel = value
        End Set
    End Property
    ''' <summary>
    ''' returns the value of this cell.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Value() As Double
        Get
            Return mvarValue
        End Get
        Set(ByVal Value As Double)
            mvarValue = Value
        End Set
    End Property
    ''' <summary>
    ''' returns the percentage represented by this cell.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Percentage() As Double
        Get
            Return mvarPercentage
        End Get
        Set(ByVal Value As Double)
            mvarPercentage = Value
        End Set
    End Property
    ''' <summary>
    ''' returns the olap - formatted value of this cell.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FormattedValue() As String
        Get
            Return mvarFormattedValue
        End Get
        Set(ByVal Value As String)
            mvarFormattedValue = Value
        End Set
    End Property
    ''' <summary>
    ''' returns the formatted percentage of this cell.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FormattedPercentage() As String
        Get
            Return mvarFormattedPercentage
        End Get
        Set(ByVal Value As String)
            mvarFormattedPercentage = Value
        End Set
    End Property
#End Region

End Class


#End Region
''' -<CodeScope>
Public Class Helper

    ''' <summary>
    ''' Normalises stored MDX text for display. An empty input comes back unchanged. A Nothing input
    ''' makes Length throw; the empty Catch swallows it and the Finally returns Nothing.
    ''' </summary>
    Public Shared Function OptimizeMdxCommand(MyInputString As String) As String

        Dim ReturnString As String = String.Empty
        Dim ReplaceStartIndex As Integer

        Try
            ReturnString = MyInputString
            If ReturnString.Length > 0 Then
                ' "|" stands for a line break in the stored text, so every pipe becomes CRLF. A
                ' pipe inside a quoted member name is split too.
                ReturnString = Replace(ReturnString, "|", vbCrLf)
                ' Tabs become three spaces here, so the indent-stripping loop below also removes
                ' tab indentation.
                ReturnString = Replace(ReturnString, vbTab, "   ")
                ' i want to eliminate all double vbCrLf
                ReturnString = ReturnString.Trim
                ' One Replace pass only joins non-overlapping pairs, so runs of blank lines need
                ' several passes. For example, four CRLFs in a row become two, then one. Trim also
                ' drops CR and LF at both ends, so the text never starts or ends with a line
                ' break.
                While True
                    ReplaceStartIndex = InStr(1, ReturnString, vbCrLf & vbCrLf, CompareMethod.Text)
                    If ReplaceStartIndex > 0 Then
                        ReturnString = Replace(ReturnString, vbCrLf & vbCrLf, vbCrLf)
                        ReturnString = ReturnString.Trim
                    Else
                        Exit While
                    End If
                End While
                ' Each pass removes one leading space from every line. A line indented by two tabs
                ' (six spaces) needs six passes. Spaces inside a line are kept. This runs after
                ' the blank-line loop, so a line that held only spaces stays as an empty line.
                While True
                    ReplaceStartIndex = InStr(1, ReturnString, vbCrLf & " ", CompareMethod.Text)
                    If ReplaceStartIndex > 0 Then
                        ReturnString = Replace(ReturnString, vbCrLf & " ", vbCrLf)
                        ReturnString = ReturnString.Trim
                    Else
                        Exit While
                    End If
                End While
                If Left(ReturnString, vbCrLf.Length) = vbCrLf Then
                    ReturnString = Mid(ReturnString, vbCrLf.Length + 1)
                End If
                If Right(ReturnString, vbCrLf.Length) = vbCrLf Then
                    ReturnString = Mid(ReturnString, 1, ReturnString.Length - vbCrLf.Length)
                End If
            End If
            Return ReturnString
        Catch ex As Exception
        Finally
            OptimizeMdxCommand = ReturnString
        End Try

    End Function

    ''' <summary>
    ''' Gets the hierarchy name.
    ''' </summary>
    ''' <param name="MyLevel">My level.</param>
    ''' <returns></returns>
    Public Shared Function GetHeirarchyName(ByRef MyLevel As Level) As String

        Dim ReturnValue As String = String.Empty
        ' A missing level gives an empty string, not an exception.
        If MyLevel Is Nothing Then Return ReturnValue

        ' Name equal to UniqueName means the hierarchy has no dimension prefix. Then the caption
        ' is preferred, and the bracket-stripped name is the fallback.
        If MyLevel.Heirarchy.Name.Equals(MyLevel.Heirarchy.UniqueName) Then
            If Not MyLevel.Heirarchy.Caption.Equals("") Then
                ReturnValue = MyLevel.Heirarchy.Caption
            Else
                ReturnValue = Replace(MyLevel.Heirarchy.Name, "[", "")
                ReturnValue = Replace(ReturnValue, "]", "")
            End If
        Else
            ' Otherwise the qualified unique name is shown without brackets, e.g.
            ' "[Date].[Calendar]" becomes "Date.Calendar".
            ReturnValue = Replace(MyLevel.Heirarchy.UniqueName, "[", "")
            ReturnValue = Replace(ReturnValue, "]", "")
        End If
        GetHeirarchyName = ReturnValue

    End Function

End Class

''' -<CodeScope>
Public Class ScrollPositionChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="newValue"></param>
    ''' <param name="oldValue"></param>
    ''' <remarks></remarks>
    Public Sub New(newValue As Integer, oldValue As Integer)
        ' Both positions are kept as given; Delta is worked out from them on each read.
        m_NewValue = newValue
        m_OldValue = oldValue
    End Sub

    Dim m_NewValue As Integer
    ''' <summary>
    ''' New scroll bar position.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NewValue As Integer
        Get
            NewValue = m_NewValue
        End Get
    End Property

    Dim m_OldValue As Integer
    ''' <summary>
    ''' Old scroll bar position.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OldValue As Integer
        Get
            OldValue = m_OldValue
        End Get
    End Property

    ''' <summary>
    ''' Delta difference.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Delta As Integer
        Get
            ' Positive when the position moves back. A move from 10 to 4 gives 6, and 4 to 10
            ' gives -6.
            Delta = m_OldValue - m_NewValue
        End Get
    End Property
End Class

#Region "UITypeEditor for SuperNode.IconIndex"
''' -<CodeScope>
Friend Class SuperNodeIconEditor
    Inherits System.Drawing.Design.UITypeEditor

    Private imageEditor As System.Drawing.Design.UITypeEditor
    Private il As ImageList

    Public Sub New()

        ' Borrows the stock Image editor so that an integer icon index can be previewed as a
        ' picture in the property grid.
        imageEditor = CType(System.ComponentModel.TypeDescriptor.GetEditor(GetType(Image), GetType(UITypeEditor)), UITypeEditor)

    End Sub

    Public Overrides Function GetPaintValueSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean

        Return imageEditor.GetPaintValueSupported(context)

    End Function

    Public Overrides Sub PaintValue(e As PaintValueEventArgs)

        ' The list is taken from the node being painted, so each node previews its own icons.
        If Not e.Context Is Nothing AndAlso TypeOf e.Context.Instance Is ABCAnalysisNode Then
            il = CType(e.Context.Instance, ABCAnalysisNode).ImageList
        End If

        ' No image list, or an empty one, means there is nothing to preview.
        If il Is Nothing Then
            Return
        End If

        If il.Images.Count = 0 Then
            Return
        End If

        If Not imageEditor Is Nothing Then

            If TypeOf e.Value Is Int32 Then
                Dim v As Integer = DirectCast(e.Value, Int32)
                ' Only an Integer inside 0 to Count-1 is drawn. Other values and out-of-range
                ' indexes leave the box blank.
                If v >= 0 And v <= il.Images.Count - 1 Then
                    imageEditor.PaintValue(New PaintValueEventArgs(e.Context, il.Images(v), e.Graphics, e.Bounds))
                End If
            End If

        End If

    End Sub

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

        ' il is also set in PaintValue from the node being painted. Here the list kept is that
        ' of the node being edited. context.Instance must be a single ABCAnalysisNode, or the
        ' cast throws.
        il = CType(context.Instance, ABCAnalysisNode).ImageList

        Return imageEditor.GetEditStyle(context)

    End Function

End Class
#End Region

''' -<CodeScope>
Public Class ABCGlobals

    ''' <summary>
    ''' Interface captions. Changing a value changes the visible text wherever that constant is
    ''' used.
    ''' </summary>
    Public Const ELEMENT_NODE_SIZE As String = "Node Size"
    Public Const ELEMENT_NODE_SIZE_SMALL As String = "Small"
    Public Const ELEMENT_NODE_SIZE_MEDIUM As String = "Medium"
    Public Const ELEMENT_NODE_SIZE_LARGE As String = "Large"
    Public Const ELEMENT_SEGMENTS As String = "Segments"

    Public Const ELEMENT_GRAPH As String = "Graph"
    Public Const ELEMENT_PARETO As String = "Pareto"
    Public Const ELEMENT_PRINT As String = "Print"
    Public Const ELEMENT_CONNECT As String = "Connect"

    Public Const ELEMENT_ABC As String = "ABC"
    Public Const ELEMENT_ABC_EXPECTED As String = "ABC+ Expected"
    Public Const ELEMENT_ABC_FOUND As String = "ABC+ Found"
    ''' <summary>
    ''' The trailing space is part of the caption, so text appended right after it stays separated.
    ''' </summary>
    Public Const ELEMENT_REMAINING As String = "Remaining "

    ''' <summary>
    ''' Context-menu captions.
    ''' </summary>
    Public Const POPUP_MENU_ADD_TO_MEMBER As String = "Add Item To Member Area"
    Public Const POPUP_MENU_ADD_TO_FILTER As String = "Add Item To Filter Area"
    Public Const POPUP_MENU_ADD_TO_MEASURE As String = "Add Item To Measure Area"
    Public Const POPUP_MENU_PROPERTIES As String = "Properties"
    Public Const POPUP_MENU_REFRESH As String = "Refresh"
    Public Const POPUP_MENU_CLEAR As String = "Clear"
    Public Const POPUP_MENU_CLEAR_MEMBER As String = "Clear Member data"
    Public Const POPUP_MENU_CLEAR_FILTER As String = "Clear Filter data"
    Public Const POPUP_MENU_CLEAR_MEASURE As String = "Clear Measure data"
    Public Const POPUP_MENU_SEARCH_MEMBERS As String = "Find members..."
    Public Const POPUP_MENU_DELETE As String = "Delete"
    Public Const POPUP_MENU_SELECT_ALL As String = "Select all"
    Public Const POPUP_MENU_MOVE_UP As String = "Move up"
    Public Const POPUP_MENU_MOVE_DOWN As String = "Move down"

    'PAGE MANAGER
    Public Const ELEMENT_SEGMENT As String = "Segment"
    ''' <summary>
    ''' Column captions for the segment table.
    ''' </summary>
    Public Const ELEMENT_DISPLAY_NAME As String = "Display Name"
    Public Const ELEMENT_VALUE As String = "Value"
    Public Const ELEMENT_PERCENTAGE As String = "Percentage"


    ''' <summary>
    ''' Composite format string; {0} is filled in with String.Format, e.g. with a segment letter.
    ''' </summary>
    Public Const ELEMENT_TOTAL_0 As String = "Total {0}"

    Public Const ELEMENT_TOTAL As String = "Total"

    ''' <summary>
    ''' Per-segment total captions, one for each of segments A to F.
    ''' </summary>
    Public Const ELEMENT_TOTAL_A As String = "Total A"
    Public Const ELEMENT_TOTAL_B As String = "Total B"
    Public Const ELEMENT_TOTAL_C As String = "Total C"
    Public Const ELEMENT_TOTAL_D As String = "Total D"
    Public Const ELEMENT_TOTAL_E As String = "Total E"
    Public Const ELEMENT_TOTAL_F As String = "Total F"

    ''' <summary>
    ''' Segment captions, one for each of segments A to F.
    ''' </summary>
    Public Const ELEMENT_A_SEGMENT As String = "A Segment"
    Public Const ELEMENT_B_SEGMENT As String = "B Segment"
    Public Const ELEMENT_C_SEGMENT As String = "C Segment"
    Public Const ELEMENT_D_SEGMENT As String = "D Segment"
    Public Const ELEMENT_E_SEGMENT As String = "E Segment"
    Public Const ELEMENT_F_SEGMENT As String = "F Segment"

    Public Const ELEMENT_CHILD_MEMBERS As String = "Child members"
    Public Const ELEMENT_MAX_MEMBERS As String = "Maximum members"
    Public Const ELEMENT_APPLY As String = "Apply"

    Public Const ELEMENT_SIMULATION_TYPE As String = "Simulation Type"

    Public Const ELEMENT_MEMBERS As String = "Members"

    Public Const ELEMENT_CONTRIBUTION As String = "Contribution"

    ''' <summary>
    ''' States the check shown to the user: member shares and contributions of all segments each add
    ''' up to 100%.
    ''' </summary>
    Public Const ELEMENT_INFO As String = "The total members and also the total contribution from each segment should be 100%."
    Public Const ELEMENT_SETTINGS As String = "Settings"


End Class
