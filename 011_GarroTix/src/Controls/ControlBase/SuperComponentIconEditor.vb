' Two UITypeEditors show an integer image index property as a thumbnail from the edited
' component's ImageList, forwarding painting and edit style to the framework's standard Image
' editor. Each class caches the ImageList in GetEditStyle from the instance being edited, a
' SuperComponent or a SuperPanel, and PaintValue draws nothing until that has happened.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing
Imports System.Windows.Forms

Namespace Controls.ControlBase
Class SuperComponentIconEditor
    Inherits UITypeEditor

    Private imageEditor As UITypeEditor
    Private il As ImageList

    Public Sub New()
        ' This looks up the editor registered for Image so painting and edit style can be
        ' forwarded to it.
        imageEditor = TypeDescriptor.GetEditor(GetType(Image), GetType(UITypeEditor))
    End Sub

    Public Overloads Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return imageEditor.GetPaintValueSupported(context)
    End Function

    Public Overloads Overrides Sub PaintValue(ByVal e As PaintValueEventArgs)
        Dim imageIndex As Integer
        If il Is Nothing Then Return
        If il.Images.Count = 0 Then Return
        ' Only Int32 values are drawn, and an index outside the list draws nothing; with three
        ' images, 0 to 2 are valid and 3 is skipped.
        If Not imageEditor Is Nothing And TypeOf (e.Value) Is Int32 Then
            imageIndex = CType(e.Value, Integer)
            If imageIndex >= 0 And imageIndex <= il.Images.Count - 1 Then
                imageEditor.PaintValue(New PaintValueEventArgs(e.Context, il.Images(imageIndex), e.Graphics, e.Bounds))
            End If
        End If
    End Sub
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Dim b As SuperComponent
        ' context.Instance must be a SuperComponent, since CType throws for any other instance,
        ' and the ImageList read here is the one later PaintValue calls use.
        b = CType(context.Instance, SuperComponent)
        il = b.ImageList

        Return imageEditor.GetEditStyle(context)
    End Function
End Class

Class SuperPanelIconEditor
    Inherits UITypeEditor

    Private imageEditor As UITypeEditor
    Private il As ImageList

    Public Sub New()
        imageEditor = TypeDescriptor.GetEditor(GetType(Image), GetType(UITypeEditor))
    End Sub

    Public Overloads Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return imageEditor.GetPaintValueSupported(context)
    End Function

    Public Overloads Overrides Sub PaintValue(ByVal e As PaintValueEventArgs)
        Dim imageIndex As Integer
        If il Is Nothing Then Return
        If il.Images.Count = 0 Then Return
        If Not imageEditor Is Nothing And TypeOf (e.Value) Is Int32 Then
            imageIndex = CType(e.Value, Integer)
            If imageIndex >= 0 And imageIndex <= il.Images.Count - 1 Then
                imageEditor.PaintValue(New PaintValueEventArgs(e.Context, il.Images(imageIndex), e.Graphics, e.Bounds))
            End If
        End If
    End Sub
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Dim b As SuperPanel
        ' This works as in the SuperComponent editor, except that the edited instance must be a
        ' SuperPanel.
        b = CType(context.Instance, SuperPanel)
        il = b.ImageList

        Return imageEditor.GetEditStyle(context)
    End Function
End Class
End Namespace
