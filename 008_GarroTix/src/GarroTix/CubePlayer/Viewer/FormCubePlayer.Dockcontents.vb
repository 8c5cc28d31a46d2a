Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
    ''' <summary>
    ''' Дочерний контент отображает настройки для выбора
    ''' функций множеств в строках и столбцах куба для каждого из 
    ''' аналитических объектов куба. 
    ''' Может использоваться для отображения функций множеств одного
    ''' участника в режиме отчета или множества функций множеств всех 
    ''' участников в режиме конструктора запросов.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class DockContentSetFunctions
        Inherits DockingManager.DockContent

        Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Отображение функции множеств
        ''' </summary>
        ''' <param name="MySource">Источник данных</param>
        ''' <remarks>
        ''' Отображение может очищаться, если в качестве аргумента подать Nothing.
        ''' В любом другом случае аргумент должен содержать в себе инициализированный
        ''' класс FormQueryDesignerSource
        ''' </remarks>
        Friend Sub ViewItem(ByRef MySource As FormQueryDesignerSource)

            ' Both areas are emptied first, so passing Nothing clears the panel and a repeat call
            ' never leaves the previous selectors behind.
            SMRowFunctionArea.Controls.Clear()
            SMColumnFunctionArea.Controls.Clear()

            If MySource Is Nothing Then
                'Ничего не делаем...
            Else
                'Проверка входных переменных...
                If MySource.QueryRowFunctionSelector Is Nothing Then Exit Sub
                ' If either selector is missing, both areas stay empty; one selector is never
                ' shown alone.
                If MySource.QueryColumnFunctionSelector Is Nothing Then Exit Sub
                'Присоединяяем контролы...
                MySource.QueryRowFunctionSelector.Dock = DockStyle.Fill
                MySource.QueryColumnFunctionSelector.Dock = DockStyle.Fill

                'Присвоение заголовка...
                MySource.QueryRowFunctionSelector.Caption = My.Resources.CubePlayerLocalization.TITLE_ROW_SET_FUNCTIONS
                MySource.QueryColumnFunctionSelector.Caption = My.Resources.CubePlayerLocalization.TITLE_COLUMN_SET_FUNCTIONS

                'Присвоение переменной показа заголовков....
                MySource.QueryRowFunctionSelector.ShowHeaders = True
                MySource.QueryColumnFunctionSelector.ShowHeaders = True

                ' A control has only one parent, so adding a selector moves it here from wherever
                ' it was shown before.
                SMRowFunctionArea.Controls.Add(MySource.QueryRowFunctionSelector)
                SMColumnFunctionArea.Controls.Add(MySource.QueryColumnFunctionSelector)
                'Отображение поверх все элементов...
                MySource.QueryRowFunctionSelector.BringToFront()
                MySource.QueryColumnFunctionSelector.BringToFront()
            End If
        End Sub

        Private Sub OnMyDockStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DockStateChanged
            ' Docked at top or bottom the panel is wide, so the areas sit side by side as in the
            ' designer layout; docked left or right they are stacked. Other states keep the
            ' current direction.
            Select Case DockState
                Case DockState.DockTop, DockState.DockBottom
                    MainPanel.PanelDirection = SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
                Case DockState.DockLeft, DockState.DockRight
                    MainPanel.PanelDirection = SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
            End Select
        End Sub
    End Class

    Partial Public Class DockContentMemberProperty
        Inherits DockingManager.DockContent

        Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Отображение свойств
        ''' </summary>
        ''' <param name="MyQueryDesignerMemberPropertySource">Источник данных</param>
        ''' <remarks>
        ''' Отображение может очищаться, если в качестве аргумента подать Nothing.
        ''' В любом другом случае аргумент должен содержать в себе инициализированный
        ''' класс QueryDesignerMemberPropertyDataSource
        ''' </remarks>
        Friend Sub ViewItem(ByRef MyQueryDesignerMemberPropertySource As QueryDesignerMemberPropertyDataSource)

            ' Removed controls are not disposed; they stay with their source and can be shown
            ' again.
            Controls.Clear()
            If MyQueryDesignerMemberPropertySource Is Nothing Then
                'Ничего не делаем...
            Else
                'Отобразим на форме контрол
                MyQueryDesignerMemberPropertySource.Dock = DockStyle.Fill
                Controls.Add(MyQueryDesignerMemberPropertySource)
                MyQueryDesignerMemberPropertySource.BringToFront()
            End If
        End Sub
    End Class

End Namespace
