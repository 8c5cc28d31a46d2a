' Builds a trend settings dialog with a type combo, a forecast-period spinner and four check
' boxes, laid out with the field-table helpers of the Viewer namespace. The caller sets the public
' properties before showing the dialog and reads them back after OK. TType maps a type name to and
' from the combo selection. SetButtonIcons must run after the caller assigns ImageList16, because
' the constructor leaves that list Nothing.
Namespace GarroTix.Controls.MSOlap80.InteropAdomd

''' <summary>
''' Asks for the trend line of a graph: its type ("None" turns trends off, the other names are
''' the chart's trend line types), the number of forecast periods, and the average, minimum and
''' maximum lines.
''' </summary>
Public Class DialogTrendNew
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Public ImageList16 As ImageList
    Public ImageList16Olap As ImageList
    ''' <summary>
    ''' The spinner is public, so callers read and set the period count directly. Its range is 0 to
    ''' 1000, because Minimum keeps its default of 0.
    ''' </summary>
    Public ReadOnly NUDIndex As New NumericUpDown With {.Maximum = 1000}
    Private ReadOnly ComboType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly CheckAverage As New CheckBox With {.Text = "Average", .AutoSize = True}
    Private ReadOnly CheckMin As New CheckBox With {.Text = "Minimum", .AutoSize = True}
    Private ReadOnly CheckMax As New CheckBox With {.Text = "Maximum", .AutoSize = True}
    Private ReadOnly CheckStacked As New CheckBox With {.Text = "If stacked, use one point", .AutoSize = True}

    Public Sub New(ByVal MyCaption As String, ByVal MyDescription As String)
        MyBase.New()
        Me.Text = If(String.IsNullOrEmpty(MyCaption), "Trend", MyCaption)
        ' The helpers are fully qualified because this class is declared in a different namespace.
        Dim table As TableLayoutPanel = GarroTix.CubePlayer.Viewer.CreateFieldTable(Me)
        ' The description row is added only when there is text, so otherwise the trend combo is
        ' the first row.
        If Not String.IsNullOrEmpty(MyDescription) Then GarroTix.CubePlayer.Viewer.AddField(table, "", New Label With {.Text = MyDescription, .AutoSize = True})
        GarroTix.CubePlayer.Viewer.AddField(table, "Trend:", ComboType)
        GarroTix.CubePlayer.Viewer.AddField(table, "Forecast periods:", NUDIndex)
        GarroTix.CubePlayer.Viewer.AddField(table, "", CheckAverage)
        GarroTix.CubePlayer.Viewer.AddField(table, "", CheckMin)
        GarroTix.CubePlayer.Viewer.AddField(table, "", CheckMax)
        GarroTix.CubePlayer.Viewer.AddField(table, "", CheckStacked)
        ' "None" is always item 0 and comes ahead of the chart library's trend type names, which
        ' follow in the order that GetNames returns them.
        ComboType.Items.Add("None")
        For Each name As String In [Enum].GetNames(GetType(C1.Win.C1Chart.TrendLineTypeEnum))
            ComboType.Items.Add(name)
        Next
        ' Starting on "None" means a dialog closed without changes reports no trend.
        ComboType.SelectedIndex = 0
        ButtonOk.Enabled = True
    End Sub

    Public Sub SetButtonIcons()
        Try
            ' Indexes 167 to 169 must exist in ImageList16. If the list is Nothing or too short,
            ' the exception is swallowed, and any image set before the failure stays in place.
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
        Catch ex As Exception
        End Try
    End Sub

    Public Property TType() As String
        Get
            ' Returns "None", one of the enum names, or Nothing if no item is selected.
            Return CStr(ComboType.SelectedItem)
        End Get
        Set(ByVal value As String)
            ' Matching uses string equality, so it is case-sensitive. An empty name or a name that
            ' is not in the list selects "None" instead of throwing.
            If Not String.IsNullOrEmpty(value) AndAlso ComboType.Items.Contains(value) Then ComboType.SelectedItem = value Else ComboType.SelectedIndex = 0
        End Set
    End Property

    Public Property DoWeHaveAverage() As Boolean
        Get
            Return CheckAverage.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckAverage.Checked = value
        End Set
    End Property

    Public Property DoWeHaveMin() As Boolean
        Get
            Return CheckMin.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckMin.Checked = value
        End Set
    End Property

    Public Property DoWeHaveMax() As Boolean
        Get
            Return CheckMax.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckMax.Checked = value
        End Set
    End Property

    Public Property IfStackedUseOnePoint() As Boolean
        Get
            Return CheckStacked.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckStacked.Checked = value
        End Set
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Cancel only sets DialogResult, and the properties still hold whatever the user changed,
        ' so callers must check the result before reading them.
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
