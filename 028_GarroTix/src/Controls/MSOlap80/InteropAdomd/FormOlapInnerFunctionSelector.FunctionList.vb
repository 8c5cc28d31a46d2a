' Fills the inner-function dialog's function combo box with MDX set functions, each shown as its
' name, " - ", and a localized description. DoWeHaveTuple and bIsCallFromDesigner decide only
' whether two groups of four entries show real functions or blank strings. The list length and
' every entry's index stay the same whichever flags are set.
Imports System.Data.OleDb
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext
Imports GarroTix.Controls.Base.CommonDefinitions
Imports GarroTix.QR.OLAP.Dialogs
Imports GarroTix.Forms

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Builds 23 entries: fourteen fixed functions at indices 0 to 13, two switchable groups at 14
    ''' to 17 and 18 to 21, and Item(n) at 22.
    ''' </summary>
    Private Sub PrepareFunctions()
        ' Clearing first lets repeated calls rebuild the list without duplicating entries.
        Me.ComboBoxFunction.Items.Clear()
        ' The text before " - " is the function name; the resource string after it is only a
        ' display description.
        Me.ComboBoxFunction.Items.Add("TopCount - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT)
        Me.ComboBoxFunction.Items.Add("TopPercent - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT)
        Me.ComboBoxFunction.Items.Add("TopSum - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM)

        Me.ComboBoxFunction.Items.Add("BottomCount - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT)
        Me.ComboBoxFunction.Items.Add("BottomPercent - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT)
        Me.ComboBoxFunction.Items.Add("BottomSum - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM)

        Me.ComboBoxFunction.Items.Add("Head - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD)
        Me.ComboBoxFunction.Items.Add("Tail - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL)

        Me.ComboBoxFunction.Items.Add("Order - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER)

        Me.ComboBoxFunction.Items.Add("Filter - " & My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER)

        Me.ComboBoxFunction.Items.Add("Hierarchize - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize)

        Me.ComboBoxFunction.Items.Add("OrderByABC - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC)

        Me.ComboBoxFunction.Items.Add("Remove - " & My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE)

        Me.ComboBoxFunction.Items.Add("Isolate - " & My.Resources.CubePlayerLocalization.Z0032_ISOLATE)

        ' With a tuple, four blank items take the place of NonEmpty, VisualTotals, ParallelPeriods
        ' and DDLevel, so indices 14 to 17 stay occupied and later entries do not shift.
        If Me.DoWeHaveTuple Then
            Me.ComboBoxFunction.Items.Add("")
            Me.ComboBoxFunction.Items.Add("")
            Me.ComboBoxFunction.Items.Add("")
            Me.ComboBoxFunction.Items.Add("")
        Else
            Me.ComboBoxFunction.Items.Add("NonEmpty - " & My.Resources.CubePlayerLocalization.Z0025_NONEMPTY)
            Me.ComboBoxFunction.Items.Add("VisualTotals - " & My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS)
            Me.ComboBoxFunction.Items.Add("ParallelPeriods - " & My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS)
            Me.ComboBoxFunction.Items.Add("DDLevel - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL)
        End If

        ' When called from the designer, the drill-down and drill-up set and member entries at 18
        ' to 21 are blanked the same way, which keeps Item(n) at index 22 in every case.
        If Me.bIsCallFromDesigner Then
            Me.ComboBoxFunction.Items.Add("")
            Me.ComboBoxFunction.Items.Add("")
            Me.ComboBoxFunction.Items.Add("")
            Me.ComboBoxFunction.Items.Add("")
        Else
            Me.ComboBoxFunction.Items.Add("DDSet - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_SET)
            Me.ComboBoxFunction.Items.Add("DDMember - " & My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_MEMBER)
            Me.ComboBoxFunction.Items.Add("DUMember - " & My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_MEMBER)
            Me.ComboBoxFunction.Items.Add("DUSet - " & My.Resources.CubePlayerLocalization.Z0032_DRILL_UP_SET)
        End If

        ' Item
        Me.ComboBoxFunction.Items.Add("Item(n) - Item(n)")
    End Sub

End Class
End Namespace
