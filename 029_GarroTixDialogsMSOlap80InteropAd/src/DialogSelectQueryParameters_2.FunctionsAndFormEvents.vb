' Provides the helper logic and form event handlers for the query-parameter dialog. Loading the
' form runs Init once. Init prepares control state and cancels and closes the dialog if any
' parameter carries the failed-caption error text; otherwise it preselects the named parameter.
' Entering the More tab copies the current parameter's substitution mode, item type, data type,
' default value and current value into text boxes. GetAvailableFunctions maps an MDX function name
' to its family of related functions, and closing the form disposes the element finder and forces
' a garbage collection.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Objects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants

Partial Public Class DialogSelectQueryParameters_2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Init compares each parameter's DefaultCaption to this exact text, so the string serves as
    ''' the marker of a failed caption lookup.
    ''' </summary>
    Private Const ErrorMessage_NoConnectionForGetCaption As String = "Error during connection. Can not obtain Caption."


    ''' <summary>
    ''' Matching ignores case because UCase is applied to both the input and every case label. For
    ''' example, "lag" becomes "LAG", hits the Lead/Lag case and returns {"Lead", "Lag"}. The result
    ''' holds the whole family, including the input name itself, in the fixed order written below.
    ''' </summary>
    Private Function GetAvailableFunctions(ByVal MdxCValue As String) As List(Of String)
        GetAvailableFunctions = New List(Of String)
        Dim m As Integer = 0
        ' Starts as an empty array, so a name outside every family leaves nothing for the loop to
        ' add and yields an empty list rather than Nothing.
        Dim MDXCFunctions As String() = New String() {}
        Select Case UCase(MdxCValue)
            Case UCase("IsAncestor"), UCase("IsSibling"), UCase("Cousin"), UCase("Siblings")
                ' ReDim takes the upper bound, not the length, so ReDim MDXCFunctions(3) makes
                ' room for four names, indices 0 to 3.
                ReDim MDXCFunctions(3)
                MDXCFunctions(0) = "IsAncestor"
                MDXCFunctions(1) = "IsSibling"
                MDXCFunctions(2) = "Cousin"
                MDXCFunctions(3) = "Siblings"
            Case UCase("FirstChild"), UCase("FirstSibling"), UCase("LastChild"), UCase("LastSibling"), UCase("NextMember"), UCase("PrevMember"), UCase("Parent")
                ReDim MDXCFunctions(6)
                MDXCFunctions(0) = "FirstChild"
                MDXCFunctions(1) = "FirstSibling"
                MDXCFunctions(2) = "LastChild"
                MDXCFunctions(3) = "LastSibling"
                MDXCFunctions(4) = "NextMember"
                MDXCFunctions(5) = "PrevMember"
                MDXCFunctions(6) = "Parent"
            Case UCase("ClosingPeriod"), UCase("OpeningPeriod") 'Date
                ReDim MDXCFunctions(1)
                MDXCFunctions(0) = "ClosingPeriod"
                MDXCFunctions(1) = "OpeningPeriod"
            Case UCase("Lead"), UCase("Lag")
                ReDim MDXCFunctions(1)
                MDXCFunctions(0) = "Lead"
                MDXCFunctions(1) = "Lag"
            Case UCase("Aggregate"), UCase("Avg"), UCase("Max"), UCase("Median"), UCase("Min"), UCase("StdDev"), UCase("StdDevP"), UCase("StDev"), UCase("StDevP"), UCase("Sum"), UCase("Var"), UCase("Variance"), UCase("VarianceP"), UCase("VarP")
                ReDim MDXCFunctions(13)
                MDXCFunctions(0) = "Aggregate"
                MDXCFunctions(1) = "Avg"
                MDXCFunctions(2) = "Max"
                MDXCFunctions(3) = "Median"
                MDXCFunctions(4) = "Min"
                MDXCFunctions(5) = "StdDev"
                MDXCFunctions(6) = "StdDevP"
                MDXCFunctions(7) = "StDev"
                MDXCFunctions(8) = "StDevP"
                MDXCFunctions(9) = "Sum"
                MDXCFunctions(10) = "Var"
                MDXCFunctions(11) = "Variance"
                MDXCFunctions(12) = "VarianceP"
                MDXCFunctions(13) = "VarP"
            Case UCase("Correlation"), UCase("Covariance"), UCase("CovarianceN"), UCase("LinRegIntercept"), UCase("LinRegR2"), UCase("LinRegSlope"), UCase("LinRegVariance")
                ReDim MDXCFunctions(6)
                MDXCFunctions(0) = "Correlation"
                MDXCFunctions(1) = "Covariance"
                MDXCFunctions(2) = "CovarianceN"
                MDXCFunctions(3) = "LinRegIntercept"
                MDXCFunctions(4) = "LinRegR2"
                MDXCFunctions(5) = "LinRegSlope"
                MDXCFunctions(6) = "LinRegVariance"
            Case UCase("BottomCount"), UCase("BottomPercent"), UCase("BottomSum"), UCase("TopCount"), UCase("TopPercent"), UCase("TopSum")
                ReDim MDXCFunctions(5)
                MDXCFunctions(0) = "BottomCount"
                MDXCFunctions(1) = "BottomPercent"
                MDXCFunctions(2) = "BottomSum"
                MDXCFunctions(3) = "TopCount"
                MDXCFunctions(4) = "TopPercent"
                MDXCFunctions(5) = "TopSum"
            Case UCase("AddCalculatedMembers"), UCase("Distinct"), UCase("Hierarchize"), UCase("StripCalculatedMembers")
                ReDim MDXCFunctions(3)
                MDXCFunctions(0) = "AddCalculatedMembers"
                MDXCFunctions(1) = "Distinct"
                MDXCFunctions(2) = "Hierarchize"
                MDXCFunctions(3) = "StripCalculatedMembers"
            Case UCase("Ytd"), UCase("Mtd"), UCase("Qtd"), UCase("Wtd")
                ReDim MDXCFunctions(3)
                MDXCFunctions(0) = "Ytd"
                MDXCFunctions(1) = "Mtd"
                MDXCFunctions(2) = "Qtd"
                MDXCFunctions(3) = "Wtd"
            Case UCase("Head"), UCase("Tail")
                ReDim MDXCFunctions(1)
                MDXCFunctions(0) = "Head"
                MDXCFunctions(1) = "Tail"
        End Select
        ' m advances in step with the For Each, so names are added in index order, matching the
        ' array.
        For Each c As String In MDXCFunctions
            GetAvailableFunctions.Add(MDXCFunctions(m))
            m += 1
        Next
    End Function

    ''' <summary>
    ''' Runs every time the tab is entered, so the boxes always reflect whatever
    ''' CurrentQueryParameter refers to at that moment rather than a value captured earlier.
    ''' </summary>
    Private Sub tbMore_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMore.Enter
        With CurrentQueryParameter
            txtSubstitutionMode.Text = .MdxParameterSubstitutionMode.ToString
            txtItemType.Text = .MdxParameterItemType.ToString
            txtDataType.Text = .MdxParameterType.ToString
            txtDefaultValue.Text = .MdxParameterDefaultValue.ToString
            txtCurrentValue.Text = .MdxParameterCurrentValue.ToString
        End With
    End Sub

    Private Sub DialogSelectQueryParameters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Init()
    End Sub

    ''' <summary>
    ''' Public and guarded by initDone, so an explicit call made before the form is shown and the
    ''' later Load event do not both run the setup.
    ''' </summary>
    Public Sub Init()
        If Not initDone Then
            Me.InitialiseControlState()
            ' The flag is set before the caption check, so once the dialog has closed itself here,
            ' a later call will not repeat the check.
            initDone = True
            For Each GoParam As QueryParameter In mvarQueryParameters
                ' A caption equal to the error text means the caption could not be read over the
                ' connection. The dialog then returns Cancel and exits before any parameter is
                ' selected.
                If GoParam.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End If
            Next
            ' Preselection is reached only after every parameter has passed the caption check.
            If Not selectedParamName Is Nothing Then Me.SetSelectedParam(selectedParamName)
        End If
    End Sub
    Private Sub DialogSelectQueryParameters_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Also runs on the self-close triggered from Init, so elementFinder is disposed however
        ' the dialog ends.
        elementFinder.Dispose()
        GC.Collect()
    End Sub
End Class
