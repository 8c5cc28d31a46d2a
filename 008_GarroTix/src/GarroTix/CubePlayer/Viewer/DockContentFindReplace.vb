Namespace GarroTix.CubePlayer.Viewer
    ''' <summary>
    ''' Дочерний контент отображает форму поиска и замены
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class DockContentFindReplace
        Inherits DockingManager.DockContent

        Sub New()
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Отображение формы поиска и замены
        ''' </summary>
        ''' <param name="MySource">Источник данных</param>
        Friend Sub ViewItem(ByRef MySource As FindReplaceMDXEditor)

            ' Clearing first means Nothing empties the panel. The editor is not disposed here, and
            ' adding it moves it out of any previous parent.
            Me.Controls.Clear()
            If MySource Is Nothing Then
                'Ничего не делаем...
            Else
                'Отобразим на форме контрол
                MySource.Dock = DockStyle.Fill
                Me.Controls.Add(MySource)
                MySource.BringToFront()
            End If

        End Sub
    End Class
End Namespace
