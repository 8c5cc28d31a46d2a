Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' The query designer's calculated member dialog: the member editor of the hierarchy, marked
    ''' as the designer's own, with the format string and solve order the designer writes into the
    ''' member's WITH definition. WithMdx, when given, is the WITH text of the query's other
    ''' calculated members that the expression may name; it is shown above the dialog's fields.
    ''' </summary>
    Public Class DialogCalculatedMemberDesigner
        Inherits DialogCalculatedMemberEditor

        Private ReadOnly txtFormatString As New TextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly nudSolveOrder As New NumericUpDown With {.Dock = DockStyle.Fill, .Minimum = Integer.MinValue, .Maximum = Integer.MaxValue}
        Private ReadOnly mvarWithMdx As String

        Public Sub New(ByRef MyHeirarchy As Heirarchy, ByVal MyName As String, ByVal MyExpression As String, Optional ByVal MyWithMdx As String = "")
            MyBase.New(MyHeirarchy, MyName, MyExpression)
            IsItDesignerCall = True
            mvarWithMdx = If(MyWithMdx, "")
            Dim MyPanel As New TableLayoutPanel With {.Dock = DockStyle.Bottom, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8, 0, 8, 0)}
            MyPanel.Controls.Add(New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0042_FORMAT_STRING})
            MyPanel.Controls.Add(txtFormatString)
            MyPanel.Controls.Add(New Label With {.AutoSize = True, .Text = My.Resources.CubePlayerLocalization.Z0042_SOLVE_ORDER})
            MyPanel.Controls.Add(nudSolveOrder)
            If mvarWithMdx.Trim <> "" Then
                MyPanel.Controls.Add(New TextBox With {.Text = mvarWithMdx, .ReadOnly = True, .Multiline = True, .Height = 60, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}, 0, 2)
                MyPanel.SetColumnSpan(MyPanel.GetControlFromPosition(0, 2), 2)
            End If
            Controls.Add(MyPanel)
        End Sub

        Public ReadOnly Property WithMdx() As String
            Get
                Return mvarWithMdx
            End Get
        End Property

        Public Property Formatstring() As String
            Get
                Return txtFormatString.Text
            End Get
            Set(ByVal value As String)
                txtFormatString.Text = value
            End Set
        End Property

        Public Property SolveOrder() As Integer
            Get
                Return CInt(nudSolveOrder.Value)
            End Get
            Set(ByVal value As Integer)
                nudSolveOrder.Value = value
            End Set
        End Property

    End Class
End Namespace
