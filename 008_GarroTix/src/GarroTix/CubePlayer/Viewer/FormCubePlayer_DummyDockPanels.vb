Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Пустое доковое окно внизу основной формы настройки
''' отчетов Excel и Word, так как в противном случае размер в 4 пта
''' для правого и левого дока минимальный
''' </summary>
''' <remarks>Пустое доковое окно внизу основной формы настройки</remarks>
    Partial Public Class DockDummyContentBottom
        Inherits DockingManager.DockContent

    ''' <summary>
    ''' No controls are added, so the window stays empty and only takes up space in the dock area
    ''' named by ShowHint.
    ''' </summary>
    Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

    End Sub
    End Class

    ''' <summary>
    ''' Пустое доковое окно левее основной формы настройки
    ''' отчетов Excel и Word, так как в противном случае размер в 4 пта
    ''' для правого и левого дока минимальный
    ''' </summary>
    ''' <remarks>Пустое доковое окно левее основной формы настройки</remarks>
    Partial Public Class DockDummyContentLeft
        Inherits DockingManager.DockContent

        ''' <summary>
        ''' Same as the bottom panel, but ShowHint places it in the left dock area.
        ''' </summary>
        Sub New()

            ' Этот вызов является обязательным для конструктора форм Windows.
            InitializeComponent()

        End Sub
    End Class
End Namespace
