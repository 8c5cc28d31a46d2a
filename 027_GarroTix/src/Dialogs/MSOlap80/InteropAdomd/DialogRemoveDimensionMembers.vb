Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' "Filter more": the row and column members of the result as check-box trees; the members left
''' unchecked are removed, and MdxCommand holds the query rebuilt from the checked ones. That is the
''' job of DialogOrganizeAllDimensionMembers, so this dialog is that one under its own title.
''' </summary>
Public Class DialogRemoveDimensionMembers
    Inherits DialogOrganizeAllDimensionMembers

    Public Sub New(ByRef MyQueryTableResult As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
        MyBase.New(MyQueryTableResult)
        Try
            Me.Text = My.Resources.CubePlayerLocalization.MENU_FILTER & "+"
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
