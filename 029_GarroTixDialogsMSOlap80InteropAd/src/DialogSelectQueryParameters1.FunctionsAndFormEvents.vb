' Private helpers and form events of the query-parameter dialog. On load the form initialises
' once, and it closes with Cancel if any parameter's caption holds the no-connection error text;
' otherwise it reselects a remembered parameter. Entering the tbMore tab copies the current
' parameter's properties into text boxes. GetAvailableFunctions maps one MDX function name to the
' whole family it belongs to. Closing the form disposes elementFinder.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.ADOMD.Server2000
Imports GarroTix.Controls

#Region "DialogSelectQueryParameters"
Partial Public Class DialogSelectQueryParameters1
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Private Methods"

    ''' <summary>
    ''' The match ignores case, because both the input and every case label pass through UCase. The
    ''' result is the whole family, including the input name itself, in a fixed order. For example,
    ''' "lag" becomes "LAG", which hits the Lead/Lag case, so the result is ["Lead", "Lag"].
    ''' </summary>
    Private Function GetAvailableFunctions(ByVal MdxCValue As String) As List(Of String)

        ' Stays empty when the name fits no family, so the list returned is then empty.
        Dim ReservedFunctions() As String = New String() {}
        Select Case UCase(MdxCValue)
            Case UCase("IsAncestor"), UCase("IsSibling"), _
                 UCase("Cousin"), UCase("Siblings")
                ' Each ReDim takes the upper bound, not the length, so 3 here makes the four slots
                ' 0 to 3 that the next lines fill.
                ReDim ReservedFunctions(3)
                ReservedFunctions(0) = "IsAncestor"
                ReservedFunctions(1) = "IsSibling"
                ReservedFunctions(2) = "Cousin"
                ReservedFunctions(3) = "Siblings"

            Case UCase("FirstChild"), UCase("FirstSibling"), _
                 UCase("LastChild"), UCase("LastSibling"), _
                 UCase("NextMember"), UCase("PrevMember"), _
                 UCase("Parent")
                ReDim ReservedFunctions(6)
                ReservedFunctions(0) = "FirstChild"
                ReservedFunctions(1) = "FirstSibling"
                ReservedFunctions(2) = "LastChild"
                ReservedFunctions(3) = "LastSibling"
                ReservedFunctions(4) = "NextMember"
                ReservedFunctions(5) = "PrevMember"
                ReservedFunctions(6) = "Parent"

            Case UCase("ClosingPeriod"), UCase("OpeningPeriod")
                ReDim ReservedFunctions(1)
                ReservedFunctions(0) = "ClosingPeriod"
                ReservedFunctions(1) = "OpeningPeriod"

            Case UCase("Lead"), UCase("Lag")
                ReDim ReservedFunctions(1)
                ReservedFunctions(0) = "Lead"
                ReservedFunctions(1) = "Lag"

            Case UCase("Aggregate"), UCase("Avg"), UCase("Max"), _
                 UCase("Median"), UCase("Min"), UCase("StdDev"), _
                 UCase("StdDevP"), UCase("StDev"), UCase("StDevP"), _
                 UCase("Sum"), UCase("Var"), UCase("Variance"), _
                 UCase("VarianceP"), UCase("VarP")
                ' The upper bound 13 gives fourteen slots, one for each name in the case label
                ' above.
                ReDim ReservedFunctions(13)
                ReservedFunctions(0) = "Aggregate"
                ReservedFunctions(1) = "Avg"
                ReservedFunctions(2) = "Max"
                ReservedFunctions(3) = "Median"
                ReservedFunctions(4) = "Min"
                ReservedFunctions(5) = "StdDev"
                ReservedFunctions(6) = "StdDevP"
                ReservedFunctions(7) = "StDev"
                ReservedFunctions(8) = "StDevP"
                ReservedFunctions(9) = "Sum"
                ReservedFunctions(10) = "Var"
                ReservedFunctions(11) = "Variance"
                ReservedFunctions(12) = "VarianceP"
                ReservedFunctions(13) = "VarP"

            Case UCase("Correlation"), UCase("Covariance"), _
                 UCase("CovarianceN"), UCase("LinRegIntercept"), UCase("LinRegR2"), _
                 UCase("LinRegSlope"), UCase("LinRegVariance")
                ReDim ReservedFunctions(6)
                ReservedFunctions(0) = "Correlation"
                ReservedFunctions(1) = "Covariance"
                ReservedFunctions(2) = "CovarianceN"
                ReservedFunctions(3) = "LinRegIntercept"
                ReservedFunctions(4) = "LinRegR2"
                ReservedFunctions(5) = "LinRegSlope"
                ReservedFunctions(6) = "LinRegVariance"

            Case UCase("BottomCount"), UCase("BottomPercent"), _
                 UCase("BottomSum"), UCase("TopCount"), _
                 UCase("TopPercent"), UCase("TopSum")
                ReDim ReservedFunctions(5)
                ReservedFunctions(0) = "BottomCount"
                ReservedFunctions(1) = "BottomPercent"
                ReservedFunctions(2) = "BottomSum"
                ReservedFunctions(3) = "TopCount"
                ReservedFunctions(4) = "TopPercent"
                ReservedFunctions(5) = "TopSum"

            Case UCase("AddCalculatedMembers"), UCase("Distinct"), _
                 UCase("Hierarchize"), UCase("StripCalculatedMembers")
                ReDim ReservedFunctions(3)
                ReservedFunctions(0) = "AddCalculatedMembers"
                ReservedFunctions(1) = "Distinct"
                ReservedFunctions(2) = "Hierarchize"
                ReservedFunctions(3) = "StripCalculatedMembers"

            Case UCase("Ytd"), UCase("Mtd"), _
                 UCase("Qtd"), UCase("Wtd")
                ReDim ReservedFunctions(3)
                ReservedFunctions(0) = "Ytd"
                ReservedFunctions(1) = "Mtd"
                ReservedFunctions(2) = "Qtd"
                ReservedFunctions(3) = "Wtd"

            Case UCase("Head"), UCase("Tail")
                ReDim ReservedFunctions(1)
                ReservedFunctions(0) = "Head"
                ReservedFunctions(1) = "Tail"
        End Select

        ' create and fill list of found functions
        Dim listReservedFunctions As New List(Of String)
        ' The loop reads through this counter instead of the loop variable. Because For Each over
        ' an array walks from index 0 upward, the list keeps the array's order. An empty array
        ' skips the body and returns an empty list.
        Dim index As Integer = 0

        For Each item As String In ReservedFunctions
            listReservedFunctions.Add(ReservedFunctions(index))
            index += 1
        Next

        Return listReservedFunctions
    End Function

    ''' <summary>
    ''' This runs every time the tab is entered, so the boxes always show the properties of
    ''' whichever parameter is current at that moment.
    ''' </summary>
    Private Sub tbMore_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles tbMore.Enter

        With CurrentQueryParameter
            txtSubstitutionMode.Text = .MdxParameterSubstitutionMode.ToString()
            txtItemType.Text = .MdxParameterItemType.ToString()
            txtDataType.Text = .MdxParameterType.ToString()
            txtDefaultValue.Text = .MdxParameterDefaultValue.ToString()
            txtCurrentValue.Text = .MdxParameterCurrentValue.ToString()
        End With
    End Sub

    ''' <summary>
    ''' Load only delegates to Init. Callers may run Init themselves before showing the form, and
    ''' the initDone guard turns this second call into a no-op.
    ''' </summary>
    Private Sub DialogSelectQueryParameters_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Init()
    End Sub

    ''' <summary>
    ''' This only raises the flag; it does no initialisation of its own.
    ''' </summary>
    Public Sub InitRAG()
        IsItRAGexecution = True
    End Sub

    Public Sub Init()

        ' initDone is set right after the control state is initialised, before the caption check.
        ' A later Init call therefore does nothing, even after the dialog has cancelled itself.
        If Not initDone Then

            InitialiseControlState()
            initDone = True
            ' The first parameter that carries the error caption triggers cleanup across all
            ' parameters. Exit Sub then skips the reselection step below.
            For Each tempQueryParameter As QueryParameter In mvarQueryParameters
                'check if connection exist 
                If tempQueryParameter.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then
                    ' The failure text is not kept as a caption, so the next open looks the
                    ' captions up again.
                    For Each MyParameter As QueryParameter In mvarQueryParameters
                        If MyParameter.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then MyParameter.DefaultCaption = Nothing
                    Next
                    ' DialogResult is set before Close so that the caller of ShowDialog receives
                    ' Cancel.
                    DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End If
            Next
            ' When no name was remembered, the selection that InitialiseControlState leaves in
            ' place is kept.
            If selectedParamName IsNot Nothing Then
                SetSelectedParam(selectedParamName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This runs on every close, including the self-cancel in Init, so elementFinder is disposed on
    ''' each path out of the dialog.
    ''' </summary>
    Private Sub DialogSelectQueryParameters_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        elementFinder.Dispose()
        ' This forces a full garbage collection right after the dispose.
        GC.Collect()
    End Sub

#End Region

End Class
#End Region
