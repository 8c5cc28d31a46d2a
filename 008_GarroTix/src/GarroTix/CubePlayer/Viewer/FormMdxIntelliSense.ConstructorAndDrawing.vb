Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMdxIntelliSense

    Public Delegate Sub ProcessingStartedEventHandler()
    Public Delegate Sub SelectionMadeEventHandler()

    ''' <summary>
    ''' The suggestion popup of one MDX editor: the function lists, and the measures and the
    ''' dimension tree of MyCube (none when it is Nothing). MyBatchJobSeparator is offered among
    ''' the MDX functions.
    ''' </summary>
    Public Sub New(ByVal MyEditor As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor, ByVal MyCube As Server.Cube, ByVal MyBatchJobSeparator As String)
        InitializeComponent()
        mvarMdxQueryEditor = MyEditor
        workingCube = MyCube
        BatchJobSeparator = MyBatchJobSeparator
        buffer = ""
        backBuffer = ""
        mdxF = New List(Of String)
        elementF = New List(Of String)
        measures = New Dictionary(Of String, String)
        calculatedMeasures = New Dictionary(Of String, String)
        calculatedMDXelements = New Dictionary(Of String, String)
        sveDimenzije = New VezanaLista("", "", TipElementa.Dimension)
        InitFunctions()
        PopulateElementFunctions()
        If MyCube Is Nothing Then Exit Sub
        XCube = MyCube.Name
        XServerType = MyCube.ServerType
        Try
            For Each MyMeasure As Server.Measure In MyCube.Measures
                Dim MyList As Dictionary(Of String, String) = If(MyMeasure.IsCalculatedMember, calculatedMeasures, measures)
                If Not MyList.ContainsKey(MyMeasure.Name) Then MyList.Add(MyMeasure.Name, MyMeasure.UniqueName)
            Next
            For Each MyDimension As Server.Dimension In MyCube.Dimensions
                Dim DimensionNode As New VezanaLista(MyDimension.Caption, MyDimension.UniqueName, TipElementa.Dimension)
                sveDimenzije.Children(MyDimension.UniqueName) = DimensionNode
                For Each MyHierarchy As Server.Heirarchy In MyDimension.Heirarchies
                    Dim HierarchyNode As New VezanaLista(MyHierarchy.Caption, MyHierarchy.UniqueName, TipElementa.Hierarchy)
                    DimensionNode.Children(MyHierarchy.UniqueName) = HierarchyNode
                    ' A level's key starts with its depth, which picks its icon (Level0, Level1...).
                    For Each MyLevel As Server.Level In MyHierarchy.Levels
                        HierarchyNode.Children(MyLevel.Depth.ToString("00") & "-" & MyLevel.UniqueName) = New VezanaLista(MyLevel.Caption, MyLevel.UniqueName, TipElementa.Level)
                    Next
                Next
            Next
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A level's members join the tree when the list first goes to that level (not every level's
    ''' at the editor's opening), each named under its level, so choosing it after the level's dot
    ''' puts in "[Name]".
    ''' </summary>
    Private Sub FillLevelMembers(ByVal LevelNode As VezanaLista)
        If LevelNode.Tip <> TipElementa.Level OrElse LevelNode.Children.Count > 0 OrElse workingCube Is Nothing Then Exit Sub
        Try
            Dim MyLevel As Server.Level = workingCube.LevelFromUniqueName(LevelNode.Kljuè)
            If MyLevel Is Nothing Then Exit Sub
            For Each MyMember As Server.Member In MyLevel.Members
                LevelNode.Children(MyMember.UniqueName) = New VezanaLista(MyMember.Caption, MyLevel.UniqueName & ".[" & MyMember.Caption & "]", TipElementa.Member)
            Next
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>The editor the popup types into.</summary>
    Public ReadOnly Property MdxQueryEditor() As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
        Get
            Return mvarMdxQueryEditor
        End Get
    End Property

    ''' <summary>The name of the editor's cube.</summary>
    Private ReadOnly Property dajkocku() As String
        Get
            Return XCube
        End Get
    End Property

    ''' <summary>The kind of server of the editor's cube.</summary>
    Private ReadOnly Property dajservertip() As Server.OlapServerType
        Get
            Return XServerType
        End Get
    End Property

    ''' <summary>
    ''' The text an MDX function entry inserts, chosen by MyKey (DoubleClick, Tab or Enter, all
    ''' alike): its name, with the text that was selected in the editor when the popup opened as
    ''' its argument.
    ''' </summary>
    Private Function mojTekst(ByVal MyKey As String) As String
        Dim Name As String = Me.ListViewControl.SelectedItems(0).Text
        If String.IsNullOrEmpty(MojTekstOznaceni) Then Return Name
        Return Name & "(" & MojTekstOznaceni & ")"
    End Function

    ''' <summary>
    ''' Checks that the brackets of MyText pair up; when they do not (or MyAlwaysAsk is set) the
    ''' user is asked with MyButtons and MyCaption, else the answer is Yes. Empty text is Yes.
    ''' </summary>
    Private Function zagrade(ByVal MyText As String, ByVal MyButtons As MessageBoxButtons, ByVal MyAlwaysAsk As Boolean, ByVal MyCaption As String) As DialogResult
        If String.IsNullOrEmpty(MyText) Then Return DialogResult.Yes
        Dim Unpaired As String = ""
        For Each Pair As String In New String() {"()", "{}", "[]"}
            Dim Opened As Integer = MyText.Split(Pair(0)).Length - 1
            Dim Closed As Integer = MyText.Split(Pair(1)).Length - 1
            If Opened <> Closed Then Unpaired &= Pair(0) & " " & Opened.ToString() & " / " & Pair(1) & " " & Closed.ToString() & vbCrLf
        Next
        If Unpaired = "" AndAlso Not MyAlwaysAsk Then Return DialogResult.Yes
        Return MessageBox.Show(MyText & vbCrLf & vbCrLf & Unpaired, MyCaption, MyButtons, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' The list is owner drawn: its rows, cells and header are drawn the list's own way.
    ''' </summary>
    Private Sub ListViewControl_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles ListViewControl.DrawItem
        e.DrawDefault = True
    End Sub

    Private Sub ListViewControl_DrawSubItem(ByVal sender As Object, ByVal e As DrawListViewSubItemEventArgs) Handles ListViewControl.DrawSubItem
        e.DrawDefault = True
    End Sub

    Private Sub ListViewControl_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles ListViewControl.DrawColumnHeader
        e.DrawDefault = True
    End Sub

End Class
End Namespace
