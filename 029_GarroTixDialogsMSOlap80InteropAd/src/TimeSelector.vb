Imports System.Globalization

Namespace Global

    ''' <summary>
    ''' Picks the offsets from today of a time function parameter, one number per unit (year,
    ''' quarter, month, week, day). TimeString keeps them as (Y+0)(Q-1)(M+0)(W+0)(D+0): the query
    ''' parameter dialogs drop the brackets, split on ")" and move today by each unit in turn.
    ''' </summary>
    Public Class TimeSelector
        Inherits System.Windows.Forms.UserControl

        Private ReadOnly mvarUnits() As String = {"Y", "Q", "M", "W", "D"}
        Private ReadOnly mvarCaptions(4) As Label
        Private ReadOnly mvarOffsets(4) As NumericUpDown

        Public Sub New()
            Dim MyPanel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}
            For i As Integer = 0 To mvarUnits.Length - 1
                mvarCaptions(i) = New Label With {.AutoSize = True, .Text = mvarUnits(i), .Margin = New Padding(3, 6, 0, 0)}
                mvarOffsets(i) = New NumericUpDown With {.Minimum = -9999, .Maximum = 9999, .Width = 45}
                MyPanel.Controls.Add(mvarCaptions(i))
                MyPanel.Controls.Add(mvarOffsets(i))
            Next
            Controls.Add(MyPanel)
        End Sub

        Public Property YearCaption() As String
            Get
                Return mvarCaptions(0).Text
            End Get
            Set(ByVal value As String)
                mvarCaptions(0).Text = value
            End Set
        End Property

        Public Property QuarterCaption() As String
            Get
                Return mvarCaptions(1).Text
            End Get
            Set(ByVal value As String)
                mvarCaptions(1).Text = value
            End Set
        End Property

        Public Property MonthCaption() As String
            Get
                Return mvarCaptions(2).Text
            End Get
            Set(ByVal value As String)
                mvarCaptions(2).Text = value
            End Set
        End Property

        Public Property WeekCaption() As String
            Get
                Return mvarCaptions(3).Text
            End Get
            Set(ByVal value As String)
                mvarCaptions(3).Text = value
            End Set
        End Property

        Public Property DayCaption() As String
            Get
                Return mvarCaptions(4).Text
            End Get
            Set(ByVal value As String)
                mvarCaptions(4).Text = value
            End Set
        End Property

        ''' <summary>
        ''' Reading gives every unit with its sign; setting takes the pieces in any order, with
        ''' the unit before or after the number ((Y-1) or (-1Y)), and leaves out units at 0.
        ''' </summary>
        Public Property TimeString() As String
            Get
                Dim MyText As String = ""
                For i As Integer = 0 To mvarUnits.Length - 1
                    MyText &= "(" & mvarUnits(i) & CInt(mvarOffsets(i).Value).ToString("+0;-0", CultureInfo.InvariantCulture) & ")"
                Next
                Return MyText
            End Get
            Set(ByVal value As String)
                For Each MyOffset As NumericUpDown In mvarOffsets
                    MyOffset.Value = 0
                Next
                For Each MyPiece As String In If(Replace(value, "(", ""), "").Split(")"c)
                    For i As Integer = 0 To mvarUnits.Length - 1
                        Dim MyNumber As Integer
                        If MyPiece.ToUpper.Contains(mvarUnits(i)) AndAlso Integer.TryParse(MyPiece.ToUpper.Replace(mvarUnits(i), ""), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, MyNumber) Then
                            mvarOffsets(i).Value = Math.Max(mvarOffsets(i).Minimum, Math.Min(mvarOffsets(i).Maximum, MyNumber))
                        End If
                    Next
                Next
            End Set
        End Property

    End Class

End Namespace
