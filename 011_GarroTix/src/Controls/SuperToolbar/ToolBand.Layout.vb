Namespace Controls.SuperToolbar
    Partial Public Class ToolBand

        ''' <summary>
        ''' Creates the button collection and the state painter, and routes the collection
        ''' events to the band's button hooks.
        ''' </summary>
        Private Sub CreateButtonCollection()
            mvarColors = New ColorManager()
            mvarButtons = New ToolBarButtonCollection()
            If mvarButtonSize.IsEmpty Then
                mvarButtonSize = New Size(16, 16)
                mvarRequiredHeight = mvarButtonSize.Height + 10
            End If
            AddHandler mvarButtons.Clearing, AddressOf OnClearingButtons
            AddHandler mvarButtons.Cleared, AddressOf OnClearedButtons
            AddHandler mvarButtons.Inserting, AddressOf OnInsertingButton
            AddHandler mvarButtons.Inserted, AddressOf OnInsertedButton
            AddHandler mvarButtons.Removing, AddressOf OnRemovingButton
            AddHandler mvarButtons.Removed, AddressOf OnRemovedButton
        End Sub

        ''' <summary>
        ''' Lays the visible buttons out one after the other along the band, five pixels in from
        ''' its start: an image of ButtonSize (a separator takes six pixels), then the caption.
        ''' </summary>
        Protected Overridable Sub Recalculate()
            Me.mvarRecalculate = False
            Me.mvarClientBounds = Me.ClientRectangle
            If Me.mvarButtons Is Nothing Then Exit Sub
            Using g As Graphics = Me.CreateGraphics()
                Dim start As Integer = 5
                For Each button As ToolButton In Me.mvarButtons
                    If Not button.Visible Then
                        button.Bounds = Rectangle.Empty
                        button.ImageBounds = Rectangle.Empty
                        button.TextBounds = Rectangle.Empty
                        Continue For
                    End If
                    Dim imageWidth As Integer = Me.mvarButtonSize.Width
                    If button.ButtonType = ToolButtonTypeEnum.Seperator Then
                        imageWidth = 6
                    ElseIf button.ButtonStyle = ToolButtonStyleEnum.Text Then
                        imageWidth = 0
                    End If
                    Dim textWidth As Integer = 0
                    If button.ButtonType <> ToolButtonTypeEnum.Seperator Then textWidth = GetButtonTextlength(g, button)
                    CalculateButtonBounds(start, imageWidth, Me.mvarButtonSize.Height, textWidth, button)
                    start += imageWidth + textWidth + 4
                Next
            End Using
        End Sub

    End Class
End Namespace
