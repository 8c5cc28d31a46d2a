' Holds the common descriptive state of a named item: IDs, tooltips, name, unique name, location,
' file, friendly and short names, their original-value counterparts and a free Tag. All of it
' lives in protected fields that subclasses may set directly. The style members read and write
' string-valued style properties by name through reflection, so they only work on subclasses that
' declare public String properties named after TableStyle members. ItemComments, IsValidFile and
' IsExecutable return fixed values here, and subclasses may override them.
Imports GarroTixAdomdServer2000.Constants
Imports GarroTixAdomdServer2000.Constants.Styles
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Strings
<Serializable()> Public Class BaseObject
  Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject, IStyle

  Protected mvarObjectType As ObjectTypeEnum = ObjectTypeEnum.BaseObject
  Protected mvarObjectID As String = GuidHelper.GetGUID(False, True)
  Protected mvarShortTooltip As String = ""
  Protected mvarLongTooltip As String = ""
  Protected mvarItemCreated As String = ""
  Protected mvarItemName As String = ""
  Protected mvarItemUniqueName As String = ""
  Protected mvarItemDescription As String = ""
	Protected mvarItemLocation As String = ""
	Protected mvarItemFile As String = ""
  Protected mvarIsValidDocument As Boolean = False
  Protected mvarFriendlyName As String = ""
  Protected mvarShortNames As String = ""
  Protected mvarOriginalItemName As String = ""
  Protected mvarOriginalItemLocation As String = ""
  Protected mvarOriginalItemFile As String = ""

  Protected mvarTag As Object = Nothing

#Region "Style Handling"
  ''' <summary>
  ''' Goes through SetStyle on write but straight to GetStyle on read, so the setter uses substring
  ''' matching while the getter needs the exact member name.
  ''' </summary>
  Public Property Style(ByVal styleName As TableStyle) As String
    Get
      Return GetStyle(styleName.ToString)
    End Get
    Set(ByVal value As String)
      SetStyle(styleName.ToString, value)
    End Set
  End Property

  ''' <summary>
  ''' Stops at the first TableStyle member, in enum order, whose lower-cased name contains the
  ''' lower-cased argument; if none contains it, nothing is set.
  ''' </summary>
  Public Sub SetStyle(ByVal styleName As String, ByVal style As String) Implements IStyle.SetStyle
    Dim oAr As Array = [Enum].GetValues(GetType(TableStyle))
    Dim myVar As Object
    Dim sName As String = styleName.ToLower

    For Each myVar In oAr
      ' Substring matching lets a short name such as "row" pick the earliest member containing
      ' "row", not necessarily an exact match.
      If myVar.ToString.ToLower.Contains(sName) Then
        ' Looks up the public property on the runtime type, so the subclass must declare one with
        ' exactly the enum member's name; if it is missing, GetProperty gives Nothing and SetValue
        ' throws.
        Dim p As Reflection.PropertyInfo = Me.GetType.GetProperty(myVar.ToString)
        p.SetValue(Me, style, Nothing)
        Exit For
      End If
    Next
  End Sub

  Public Function GetStyle(ByVal styleName As String) As String Implements IStyle.GetStyle
    ' Uses the name as given with no enum lookup or substring matching, so it must match a public
    ' property name exactly.
    Dim p As Reflection.PropertyInfo = Me.GetType.GetProperty(styleName)
    Dim Value As String = p.GetValue(Me, Nothing)
    Return Value
  End Function
#End Region

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overridable ReadOnly Property ObjectType() As ObjectTypeEnum Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ObjectType
    Get
      Return mvarObjectType
    End Get
  End Property

  Public Overridable ReadOnly Property ObjectID() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ObjectID
    Get
      Return mvarObjectID
    End Get
  End Property

  Public Overridable ReadOnly Property ShortTooltip() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ShortTooltip
    Get
      Return mvarShortTooltip
    End Get
  End Property

  Public Overridable ReadOnly Property LongTooltip() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.LongTooltip
    Get
      Return mvarLongTooltip
    End Get
  End Property

  Public Overridable ReadOnly Property AssemblyName() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.AssemblyName
    Get
      ' Reports the assembly of whichever method called this getter, so the value depends on the
      ' caller rather than on this object's type.
      Return Reflection.Assembly.GetCallingAssembly.FullName
    End Get
  End Property

  Public Overridable ReadOnly Property ModuleName() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ModuleName
    Get
      ' Full namespace-qualified name of the runtime type, unlike the collections, which report
      ' the short name.
      Return Me.GetType.FullName
    End Get
  End Property
  Public Overridable Property ItemName() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemName
    Get
      Return mvarItemName
    End Get
    Set(ByVal Value As String)
      mvarItemName = Value
    End Set
  End Property
  Public Overridable Property ItemUniqueName() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemUniqueName
    Get
      Return mvarItemUniqueName
    End Get
    Set(ByVal Value As String)
      mvarItemUniqueName = Value
    End Set
  End Property
  Public Overridable Property ItemDescription() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemDescription
    Get
      Return mvarItemDescription
    End Get
    Set(ByVal Value As String)
      mvarItemDescription = Value
    End Set
  End Property
  ''' <summary>
  ''' Nothing is stored: the getter always returns an empty string and the setter discards its
  ''' value.
  ''' </summary>
  Public Overridable Property ItemComments() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemComments
    Get
      Return String.Empty
    End Get
    Set(ByVal Value As String)

    End Set
  End Property
	Public Overridable Property ItemLocation() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemLocation
		Get
			Return mvarItemLocation
		End Get
		Set(ByVal Value As String)
			mvarItemLocation = Value
		End Set
	End Property
	''' <summary>
	''' Backed by mvarShortNames; the singular and plural names refer to the same value.
	''' </summary>
	Public Overridable Property ShortName() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ShortName
		Get
			Return mvarShortNames
		End Get
		Set(ByVal Value As String)
			mvarShortNames = Value
		End Set
	End Property
  Public Overridable Property ItemFile() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemFile
    Get
      Return mvarItemFile
    End Get
    Set(ByVal Value As String)
      mvarItemFile = Value
    End Set
  End Property
  ''' <summary>
  ''' Read-only here; only a subclass can change the flag, which starts as False.
  ''' </summary>
  Public Overridable ReadOnly Property IsValidDocument() As Boolean Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.IsValidDocument
    Get
      Return mvarIsValidDocument
    End Get
  End Property

  Public Overridable Property FriendlyName() As String
    Get
      Return mvarFriendlyName
    End Get
    Set(ByVal value As String)
      mvarFriendlyName = value
    End Set
  End Property
  ''' <summary>
  ''' Holds any object the caller attaches; this class never reads or changes it.
  ''' </summary>
  Public Overridable Property Tag() As Object
    Get
      Return mvarTag
    End Get
    Set(ByVal value As Object)
      mvarTag = value
    End Set
  End Property
  ''' <summary>
  ''' Kept apart from ItemName; nothing here copies one into the other, so callers set both.
  ''' </summary>
  Public Overridable Property ItemOriginalName() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemOriginalName
    Get
      Return mvarOriginalItemName
    End Get
    Set(ByVal Value As String)
      mvarOriginalItemName = Value
    End Set
  End Property
  Public Overridable Property ItemOriginalLocation() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemOriginalLocation
    Get
      Return mvarOriginalItemLocation
    End Get
    Set(ByVal Value As String)
      mvarOriginalItemLocation = Value
    End Set
  End Property
  Public Overridable Property ItemOriginalFile() As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IBaseObject.ItemOriginalFile
    Get
      Return mvarOriginalItemFile
    End Get
    Set(ByVal Value As String)
      mvarOriginalItemFile = Value
    End Set
  End Property

  Public Overridable ReadOnly Property IsValidFile() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property IsExecutable() As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Clears only the two tooltip fields; names, IDs and all other state are left as they are.
  ''' </summary>
  Public Overridable Sub ResetToolTip()
    mvarShortTooltip = ""
    mvarLongTooltip = ""
    Exit Sub

  End Sub
End Class
