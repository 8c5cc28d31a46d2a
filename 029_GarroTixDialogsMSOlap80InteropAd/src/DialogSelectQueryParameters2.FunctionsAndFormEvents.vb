' Supplies the MDX function groups that can stand in for one another, fills the detail fields on
' the more tab, and runs the dialog's one-time setup. Load calls Init, which is guarded by
' initDone. Init sets up the controls, then cancels and closes the dialog if any parameter's
' default caption equals the no-connection message. Otherwise it reselects the remembered
' parameter. Closing the form disposes elementFinder and forces a garbage collection.
Imports System.Collections.Generic
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Partial Public Class DialogSelectQueryParameters2
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements ILocalization

    ''' <summary>
    ''' Returns the whole family that contains the given function name, matched case-insensitively
    ''' because both sides go through UCase. For example, "lag" returns {"Lead", "Lag"} and "mtd"
    ''' returns {"Ytd", "Mtd", "Qtd", "Wtd"}.
    ''' </summary>
    Private Function GetAvailableFunctions(ByVal MdxCValue As String) As List(Of String)
        Dim ret As New List(Of String)
        ' Starts as an empty array, so an empty name or one that matches no Case gives an empty
        ' list instead of Nothing.
        Dim mdxFunctionsToAdd() As String = New String() {}
        Select Case UCase(MdxCValue)
            Case UCase("IsAncestor"), UCase("IsSibling"), _
            UCase("Cousin"), _
            UCase("Siblings")
                mdxFunctionsToAdd = New String() {"IsAncestor", "IsSibling", "Cousin", "Siblings"}
            Case UCase("FirstChild"), _
            UCase("FirstSibling"), _
            UCase("LastChild"), _
            UCase("LastSibling"), _
            UCase("NextMember"), _
            UCase("PrevMember"),
            UCase("Parent")
                mdxFunctionsToAdd = New String() {"FirstChild", "FirstSibling", "LastChild", "LastSibling", _
                           "NextMember", "PrevMember", "Parent"}
            Case UCase("ClosingPeriod"), UCase("OpeningPeriod")
                mdxFunctionsToAdd = New String() {"ClosingPeriod", "OpeningPeriod"}
            Case UCase("Lead"), UCase("Lag")
                mdxFunctionsToAdd = New String() {"Lead", "Lag"}
            Case _
                    UCase("Aggregate"), UCase("Avg"), UCase("Max"),
                    UCase("Median"), UCase("Min"), UCase("StdDev"),
                    UCase("StdDevP"), UCase("StDev"), UCase("StDevP"),
                    UCase("Sum"), UCase("Var"), UCase("Variance"),
                    UCase("VarianceP"), UCase("VarP")
                mdxFunctionsToAdd = New String() {"Aggregate", "Avg", "Max", _
                           "Median", "Min", "StdDev", _
                           "StdDevP", "StDev", "StDevP", _
                           "Sum", "Var", "Variance", _
                           "VarianceP", "VarP"}
            Case UCase("Correlation"), UCase("Covariance"), _
            UCase("CovarianceN"), UCase("LinRegIntercept"), _
            UCase("LinRegR2"), UCase("LinRegSlope"), _
            UCase("LinRegVariance")
                mdxFunctionsToAdd = New String() {"Correlation", "Covariance", "CovarianceN", "LinRegIntercept", _
                            "LinRegR2", "LinRegSlope", "LinRegVariance"}
            Case UCase("BottomCount"), UCase("BottomPercent"), _
            UCase("BottomSum"), UCase("TopCount"), _
            UCase("TopPercent"), UCase("TopSum")
                mdxFunctionsToAdd = New String() {"BottomCount", "BottomPercent", "BottomSum", "TopCount", _
                         "TopPercent", "TopSum"}
            Case UCase("AddCalculatedMembers"), UCase("Distinct"),
            UCase("Hierarchize"), UCase("StripCalculatedMembers")
                mdxFunctionsToAdd = New String() {"AddCalculatedMembers", "Distinct", "Hierarchize", "StripCalculatedMembers"}
            Case UCase("Ytd"), UCase("Mtd"), _
            UCase("Qtd"), UCase("Wtd")
                mdxFunctionsToAdd = New String() {"Ytd", "Mtd", "Qtd", "Wtd"}
            Case UCase("Head"), UCase("Tail")
                mdxFunctionsToAdd = New String() {"Head", "Tail"}
        End Select
        ' Reads the array by an index kept in step with the loop, so the list keeps the family's
        ' order, not the order of the caller's name.
        Dim idx As Integer = 0
        For Each mdxCP As String In mdxFunctionsToAdd
            ret.Add(mdxFunctionsToAdd(idx))
            idx += 1
        Next
        Return ret
    End Function

    Private Sub tbMore_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbMore.Enter
        ' Reads CurrentQueryParameter each time the tab is entered, so the fields show whichever
        ' parameter is current at that moment.
        With CurrentQueryParameter
            txtSubstitutionMode.Text = .MdxParameterSubstitutionMode.ToString()
            txtItemType.Text = .MdxParameterItemType.ToString()
            txtDataType.Text = .MdxParameterType.ToString()
            txtDefaultValue.Text = .MdxParameterDefaultValue.ToString()
            txtCurrentValue.Text = .MdxParameterCurrentValue.ToString()
        End With
    End Sub

    ''' <summary>
    ''' Init is public and guarded, so if it was already called before the form shows, this call
    ''' does nothing.
    ''' </summary>
    Private Sub DialogSelectQueryParameters_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Init()
    End Sub

    ''' <CustomDesc>
    ''' <desc>
    ''' DialogSelectQueryParameters.Init()
    ''' </desc>
    ''' </CustomDesc>        
    Public Sub Init()
        ' initDone is set before the caption check, so a dialog that closes during the loop is not
        ' set up again by a later call.
        If Not initDone Then
            InitialiseControlState()
            initDone = True
            For Each qp As QueryParameter In mvarQueryParameters
                ' This caption means the parameter's caption could not be fetched for lack of a
                ' connection. The caller gets Cancel, and the parameter selection below is
                ' skipped.
                If qp.DefaultCaption = ErrorMessage_NoConnectionForGetCaption Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End If
            Next

            ' Restores the remembered parameter only after the controls are set up and all
            ' captions have passed the check.
            If Not selectedParamName Is Nothing Then
                SetSelectedParam(selectedParamName)
            End If
        End If
    End Sub
    Private Sub DialogSelectQueryParameters_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, including the early close from Init. GC.Collect then forces an
        ' immediate collection.
        elementFinder.Dispose()
        GC.Collect()
    End Sub

End Class
