' Defines a toolbar button component that holds a caption, an image index, a type, a style and
' state flags, plus layout rectangles used when painting. The style, type, caption, enabled, image
' index, pushed and visible setters compare the new value with the old one. Only a real change
' calls OnPropertyChanged, which raises PropertyChanged with the old value so a listener can
' react. Two design-time helpers support it: an icon editor that draws thumbnails from the
' button's own image list in the property grid, and a converter that writes each button as a
' parameterless constructor call followed by property assignments. A small event-args class
' carries a clicked button.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.ComponentModel
Namespace Controls.SuperToolbar
    ''' <summary>
    ''' The attributes keep the button out of the toolbox and the component tray, and route code
    ''' serialization through ToolButtonConverter.
    ''' </summary>
    <TypeConverter(GetType(ToolButtonConverter)), DesignTimeVisible(False)> <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> <System.ComponentModel.ToolboxItem(False)> Public Class ToolButton
        Inherits System.ComponentModel.Component
        Implements GarroTix.Controls.SuperToolbar.IToolButtonStyles

        'Component overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The designer container and the popup menu are released only when disposing is True;
            ' the menu exists only if PopupMenu was read at least once.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing AndAlso mvarPopupMenu IsNot Nothing Then
                mvarPopupMenu.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

        'These properties are added by the toolband and used for painting the button
        Friend Property Bounds() As Rectangle
            Get
                Return mvarBounds
            End Get
            Set(ByVal value As Rectangle)
                mvarBounds = value
            End Set
        End Property
        ''' <summary>
        ''' ImageBounds, TextBounds and DropDownBounds are plain stores with no change notification,
        ''' so setting them never raises PropertyChanged.
        ''' </summary>
        Friend Property ImageBounds() As Rectangle
            Get
                Return mvarImageBounds
            End Get
            Set(ByVal value As Rectangle)
                mvarImageBounds = value
            End Set
        End Property
        Friend Property TextBounds() As Rectangle
            Get
                Return mvarTextBounds
            End Get
            Set(ByVal value As Rectangle)
                mvarTextBounds = value
            End Set
        End Property
        Friend Property DropDownBounds() As Rectangle
            Get
                Return mvarDropDownBounds
            End Get
            Set(ByVal value As Rectangle)
                mvarDropDownBounds = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden from the property grid; the icon editor reads it through the edited instance to
        ''' draw thumbnails.
        ''' </summary>
        <Browsable(False)> Public Property ImageList() As ImageList
            Get
                Return mvarImageList
            End Get
            Set(ByVal Value As ImageList)
                ' Assigning Nothing is ignored, so a list once set can be replaced by another list
                ' but not cleared; the five-argument constructor writes the field directly and can
                ' leave it Nothing.
                If Value IsNot Nothing Then
                    mvarImageList = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Fixed per instance, because it comes from a new GUID at object creation, so it differs
        ''' on every run, including each time the designer re-creates the button.
        ''' </summary>
        Public ReadOnly Property UniqueID() As String
            Get
                Return mvarUniqueID
            End Get
        End Property
        Public Property ID() As String
            Get
                Return mvarID
            End Get
            Set(ByVal Value As String)
                If mvarID = Value Then
                Else
                    Dim MyOldValue As String = mvarID
                    mvarID = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Created on first read and kept for the life of the button, then released in Dispose.
        ''' </summary>
        Public ReadOnly Property PopupMenu() As ContextMenuStrip
            Get
                If mvarPopupMenu Is Nothing Then
                    mvarPopupMenu = New ContextMenuStrip
                End If
                Return mvarPopupMenu
            End Get
        End Property
        ''' <summary>
        ''' Like Tag, the tool tip is stored without any change notification.
        ''' </summary>
        Public Property ToolTip() As String
            Get
                Return mvarToolTip
            End Get
            Set(ByVal Value As String)
                mvarToolTip = Value
            End Set
        End Property
        ''' <summary>
        ''' This is the single notification point for the tracked setters. MyOldValue arrives as
        ''' Object, so handlers must cast it to the type that matches MyProperty, for example
        ''' Boolean for Pushed or Integer for ImageIndex.
        ''' </summary>
        Public Sub OnPropertyChanged(ByVal MyProperty As ToolButtonPropertyEnum, ByVal MyOldValue As Object)
            RaiseEvent PropertyChanged(Me, MyProperty, MyOldValue)
        End Sub
        ''' <summary>
        ''' Returns the same rectangle as Bounds, giving callers outside the assembly access because
        ''' Bounds is Friend.
        ''' </summary>
        Public Function GetButtonRect() As Rectangle
            Return mvarBounds
        End Function
        ''' <summary>
        ''' Returns the default hyphenated GUID text in upper case; it is called once per instance
        ''' from the mvarUniqueID initializer.
        ''' </summary>
        Private Function GetGUID() As String
            Return UCase(Guid.NewGuid.ToString)
        End Function
        ''' <summary>
        ''' Repeats the field-initializer defaults by writing fields, not properties, so
        ''' construction never raises PropertyChanged.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            mvarType = ToolButtonTypeEnum.Button
            mvarStyle = ToolButtonStyleEnum.Standard
            mvarCaption = ""
            mvarImageList = Nothing
            mvarImageIndex = -1
            mvarPushed = False
            mvarEnabled = True
            mvarVisible = True
            mvarToolTip = ""
        End Sub
        Public Sub New(ByVal MyCaption As String)
            Me.New()
            ' A caption of exactly "|" is shorthand for a separator, whose caption is then stored
            ' empty; any other text, including "", makes an ordinary button.
            If MyCaption = "|" Then
                mvarType = ToolButtonTypeEnum.Seperator
                mvarStyle = ToolButtonStyleEnum.Standard
                mvarCaption = ""
            Else
                mvarCaption = MyCaption
            End If
        End Sub
        ''' <summary>
        ''' Applies all five values straight to the fields after the defaults: MyImageIndex is not
        ''' checked against the list, and MyImageList may be Nothing.
        ''' </summary>
        Public Sub New(ByVal MyType As ToolButtonTypeEnum, ByVal MyStyle As ToolButtonStyleEnum, ByVal MyCaption As String, ByVal MyImageList As ImageList, ByVal MyImageIndex As Integer)
            Me.New()
            mvarType = MyType
            mvarStyle = MyStyle
            mvarCaption = MyCaption
            mvarImageList = MyImageList
            mvarImageIndex = MyImageIndex
        End Sub
        Public Property ButtonStyle() As ToolButtonStyleEnum Implements IToolButtonStyles.ButtonStyle
            Get
                Return mvarStyle
            End Get
            Set(ByVal Value As ToolButtonStyleEnum)
                ' This setter pattern is shared by the tracked properties: capture the old value,
                ' store the new one, then notify. Handlers that read the property therefore see
                ' the new value while also receiving the old one.
                If Not mvarStyle = Value Then
                    Dim MyOldValue As ToolButtonStyleEnum = mvarStyle
                    mvarStyle = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.Style, MyOldValue)
                End If
            End Set
        End Property
        Public Property ButtonType() As ToolButtonTypeEnum Implements IToolButtonStyles.ButtonType
            Get
                Return mvarType
            End Get
            Set(ByVal Value As ToolButtonTypeEnum)
                If Not mvarType = Value Then
                    Dim MyOldValue As ToolButtonTypeEnum = mvarType
                    mvarType = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.Type, MyOldValue)
                End If
            End Set
        End Property
        Public Property Caption() As String Implements IToolButtonStyles.Caption
            Get
                Return mvarCaption
            End Get
            Set(ByVal Value As String)
                ' VB string equality treats Nothing and "" as equal, so switching between them
                ' raises no notification.
                If mvarCaption = Value Then
                Else
                    Dim MyOldValue As String = mvarCaption
                    mvarCaption = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.Caption, MyOldValue)
                End If
            End Set
        End Property
        Public Property Enabled() As Boolean Implements IToolButtonStyles.Enabled
            Get
                Return mvarEnabled
            End Get
            Set(ByVal Value As Boolean)
                If Not mvarEnabled = Value Then
                    Dim MyOldValue As Boolean = mvarEnabled
                    mvarEnabled = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.Enabled, MyOldValue)
                End If
            End Set
        End Property
        ''' <summary>
        ''' The editor and ImageIndexConverter let the property grid show images, and
        ''' DefaultValue(-1) keeps the serializer from writing the no-image value.
        ''' </summary>
        <Editor(GetType(ToolButtonIconEditor), GetType(UITypeEditor)), TypeConverter(GetType(ImageIndexConverter)), DefaultValue(-1)> Public Property ImageIndex() As Integer Implements IToolButtonStyles.ImageIndex
            Get
                Return mvarImageIndex
            End Get
            Set(ByVal Value As Integer)
                If Not mvarImageIndex = Value Then
                    Dim MyOldValue As Integer = mvarImageIndex
                    mvarImageIndex = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.ImageIndex, MyOldValue)
                End If
            End Set
        End Property
        Public Property Pushed() As Boolean Implements IToolButtonStyles.Pushed
            Get
                Return mvarPushed
            End Get
            Set(ByVal Value As Boolean)
                If Not mvarPushed = Value Then
                    Dim MyOldValue As Boolean = mvarPushed
                    mvarPushed = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.Pushed, MyOldValue)
                End If
            End Set
        End Property
        Public Property Tag() As Object Implements IToolButtonStyles.Tag
            Get
                Return mvarTag
            End Get
            Set(ByVal Value As Object)
                mvarTag = Value
            End Set
        End Property
        Public Property Visible() As Boolean Implements IToolButtonStyles.Visible
            Get
                Return mvarVisible
            End Get
            Set(ByVal Value As Boolean)
                If Not mvarVisible = Value Then
                    Dim MyOldValue As Boolean = mvarVisible
                    mvarVisible = Value
                    OnPropertyChanged(ToolButtonPropertyEnum.Visible, MyOldValue)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Raised only from OnPropertyChanged, with the sender, the property identifier and the old
        ''' value.
        ''' </summary>
        Public Event PropertyChanged As ToolPropertyChangeHandler
        Protected mvarBounds As Rectangle
        Protected mvarImageBounds As Rectangle
        Protected mvarTextBounds As Rectangle
        Protected mvarDropDownBounds As Rectangle
        ''' <summary>
        ''' These initializers run before the constructor body, which then assigns the same defaults
        ''' again.
        ''' </summary>
        Protected mvarType As ToolButtonTypeEnum = ToolButtonTypeEnum.Button
        Protected mvarStyle As ToolButtonStyleEnum = ToolButtonStyleEnum.Standard
        Protected mvarCaption As String = ""
        Protected mvarPushed As Boolean = False
        Protected mvarEnabled As Boolean = True
        Protected mvarVisible As Boolean = True
        Protected mvarImageIndex As Integer = -1
        Protected mvarTag As Object = Nothing
        Protected mvarImageList As ImageList
        ''' <summary>
        ''' Evaluated once for each new instance as part of object creation, before the body of New
        ''' runs.
        ''' </summary>
        Protected mvarUniqueID As String = GetGUID()
        Protected mvarID As String
        Private mvarToolTip As String
        Private WithEvents mvarPopupMenu As ContextMenuStrip
    End Class
    ''' <summary>
    ''' A property-grid editor for ImageIndex that reuses the framework's standard Image editor for
    ''' edit style and painting, but draws the image that the index selects from the button's list.
    ''' </summary>
    Friend Class ToolButtonIconEditor
        Inherits System.Drawing.Design.UITypeEditor
        Private mvarImageEditor As UITypeEditor
        Private mvarImageList As ImageList
        Public Sub New()
            MyBase.New()
            'Get the editor for an image
            mvarImageEditor = CType(System.ComponentModel.TypeDescriptor.GetEditor(GetType(Image), GetType(UITypeEditor)), UITypeEditor)
        End Sub
        Public Overloads Overrides Function GetPaintValueSupported(ByVal MyContext As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return mvarImageEditor.GetPaintValueSupported(MyContext)
        End Function
        Public Overloads Overrides Sub PaintValue(ByVal e As System.Drawing.Design.PaintValueEventArgs)
            ' Nothing is painted until GetEditStyle has captured an image list, so thumbnails
            ' depend on that call coming first.
            If mvarImageList Is Nothing Then Exit Sub
            If mvarImageList.Images.Count = 0 Then Exit Sub

            Dim lImageIndex As Integer
            If mvarImageEditor IsNot Nothing _
            And TypeOf e.Value Is Integer Then
                lImageIndex = CInt(e.Value)
                ' The index must fall inside the list: with three images, 0 to 2 paint, while -1
                ' (the default) or 3 draws nothing.
                If lImageIndex >= 0 And lImageIndex <= mvarImageList.Images.Count - 1 Then
                    mvarImageEditor.PaintValue(New PaintValueEventArgs(e.Context, mvarImageList.Images(lImageIndex), e.Graphics, e.Bounds))
                End If
            End If
        End Sub
        Public Overloads Overrides Function GetEditStyle(ByVal MyContext As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
            ' Captures the image list of the button being edited; the cast expects
            ' MyContext.Instance to be a ToolButton.
            mvarImageList = CType(MyContext.Instance, ToolButton).ImageList
            Return mvarImageEditor.GetEditStyle(MyContext)
        End Function
    End Class
    ''' <summary>
    ''' Lets code serialization describe a button as a call to its parameterless constructor.
    ''' </summary>
    Friend Class ToolButtonConverter
        Inherits TypeConverter
        Public Overloads Overrides Function CanConvertTo(ByVal MyContext As System.ComponentModel.ITypeDescriptorContext, ByVal MyDestinationType As System.Type) As Boolean
            'We support converting only to instance descriptor
            If MyDestinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Return True
            Else
                Return MyBase.CanConvertTo(MyContext, MyDestinationType)
            End If
        End Function
        Public Overloads Overrides Function ConvertTo(ByVal MyContext As System.ComponentModel.ITypeDescriptorContext, ByVal MyCulture As System.Globalization.CultureInfo, ByVal MyValue As Object, ByVal MyDestinationType As System.Type) As Object
            If MyDestinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                'Create constructor information
                Dim MyConstructorInfo As System.Reflection.ConstructorInfo = GetType(ToolButton).GetConstructor(System.Type.EmptyTypes)
                ' Passing isComplete False tells the serializer the constructor alone does not
                ' restore the button, so it also writes the changed properties as assignments.
                Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(MyConstructorInfo, Nothing, False)
            Else
                Return MyBase.ConvertTo(MyContext, MyCulture, MyValue, MyDestinationType)
            End If
        End Function
    End Class
    ''' <summary>
    ''' Carries the clicked button to click handlers through the read-only Button property.
    ''' </summary>
    Public Class ToolButtonClickEventArgs
        Inherits System.EventArgs
        Public Sub New(ByVal Button As ToolButton)
            mvarButton = Button
        End Sub
        Public ReadOnly Property Button() As ToolButton
            Get
                Return mvarButton
            End Get
        End Property
        Private mvarButton As ToolButton
    End Class
End Namespace
