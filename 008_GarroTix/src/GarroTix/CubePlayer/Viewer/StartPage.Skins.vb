Imports System.Xml

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class StartPage

        ''' <summary>
        ''' The style text of the start page's body (back colours, gradient and node size), as the
        ''' body CDATA of the user section holds it. Setting it changes only that text.
        ''' </summary>
        Friend Property Body() As String
            Get
                If mvarBodyNode Is Nothing OrElse mvarBodyNode.ChildNodes.Count = 0 Then Return ""
                Dim Data As XmlCDataSection = TryCast(mvarBodyNode.ChildNodes(0), XmlCDataSection)
                If Data Is Nothing Then Return ""
                Return Data.Value
            End Get
            Set(ByVal Value As String)
                If mvarBodyNode Is Nothing OrElse mvarBodyNode.ChildNodes.Count = 0 Then Exit Property
                Dim Data As XmlCDataSection = TryCast(mvarBodyNode.ChildNodes(0), XmlCDataSection)
                If Data IsNot Nothing Then Data.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' The blue skin's header and nodes on the plain white body.
        ''' </summary>
        Friend Sub SetAsBlueWhite()
            SetAsBlueSkin()
            SetWhiteBody()
        End Sub

        ''' <summary>
        ''' The black skin's header and nodes on the plain white body.
        ''' </summary>
        Friend Sub SetAsBlackWhiteSkin()
            SetAsBlackSkin()
            SetWhiteBody()
        End Sub

        ''' <summary>
        ''' The silver skin's header and nodes on the plain white body.
        ''' </summary>
        Friend Sub SetAsSilverWhiteSkin()
            SetAsSilverSkin()
            SetWhiteBody()
        End Sub

        ''' <summary>
        ''' Gives the body the default white style, records the change and redraws the panel.
        ''' </summary>
        Private Sub SetWhiteBody()
            Try
                Body = CP_BODY_STYLE
                RecordChanges(True)
                FormMain.MainForm.DCStartPage.MainPanel.ParseString(CP_BODY_STYLE)
                FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
