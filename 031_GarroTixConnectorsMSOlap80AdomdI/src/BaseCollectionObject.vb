' Provides two base collections for named objects. Each instance gets an ID from GuidHelper when
' it is constructed, plus a short tooltip field and fixed values for type, long tooltip and
' assembly name. BaseCollectionObject wraps the non-generic CollectionBase and adds only an
' IndexOf that searches its inner list. CPBaseCollection is a generic list whose Add,
' CheckingExistingItem and string indexer all match items by ItemName ignoring case. As a result,
' Add stores no second item under a name already present and returns the existing item's index
' instead.
Imports GarroTixAdomdServer2000.Constants
Imports GarroTixAdomdServer2000.Constants.Styles
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Strings

<Serializable()> Public Class BaseCollectionObject
  Inherits CollectionBase
  Implements IObjectType, IToolTip

  ''' <summary>
  ''' Set once per instance by the field initializer; nothing in this class changes it afterwards.
  ''' </summary>
  Protected mvarObjectID As String = GuidHelper.GetGUID(False, True)
  Protected mvarShortTooltip As String = ""

  Public Overridable ReadOnly Property ObjectType() As ObjectTypeEnum Implements IObjectType.ObjectType
    Get
      Return ObjectTypeEnum.BaseCollection
    End Get
  End Property

  Public Overridable ReadOnly Property ModuleName() As String
    Get
      ' Gives the runtime type's short name, so a subclass reports its own name without overriding
      ' this.
      Return [GetType]().Name
    End Get
  End Property

  Public Overridable ReadOnly Property ObjectID() As String Implements IObjectType.ObjectID
    Get
      Return mvarObjectID
    End Get
  End Property
  Public Overridable ReadOnly Property ShortTooltip() As String Implements IToolTip.ShortTooltip
    Get
      Return mvarShortTooltip
    End Get
  End Property

  Public Overridable ReadOnly Property LongTooltip() As String Implements IToolTip.LongTooltip
    Get
      Return String.Empty
    End Get
  End Property

  Public Overridable ReadOnly Property AssemblyName() As String
    Get
      Return "SeltaFen"
    End Get
  End Property
  ''' <summary>
  ''' Shadows rather than overrides, so the call resolves by the variable's declared type; it
  ''' searches the CollectionBase inner list by the value's own equality.
  ''' </summary>
  Public Overridable Shadows Function IndexOf(ByVal MyValue As Object) As Integer
    Return List.IndexOf(MyValue)
  End Function
End Class

Public MustInherit Class CPBaseCollection(Of T As IBaseObject)
  Inherits List(Of T)
  Implements IObjectType, IToolTip
  Protected mvarObjectID As String = GuidHelper.GetGUID(False, True)
  Protected mvarShortTooltip As String = ""

  Public MustOverride ReadOnly Property ModuleName() As String

  Public Overridable ReadOnly Property ObjectID() As String Implements IObjectType.ObjectID
    Get
      Return mvarObjectID
    End Get
  End Property

  Public Overridable ReadOnly Property ObjectType() As ObjectTypeEnum Implements IObjectType.ObjectType
    Get
      Return ObjectTypeEnum.BaseCollection
    End Get
  End Property

  Public Overridable ReadOnly Property LongTooltip() As String Implements IToolTip.LongTooltip
    Get
      Return String.Empty
    End Get
  End Property

  Public Overridable ReadOnly Property ShortTooltip() As String Implements IToolTip.ShortTooltip
    Get
      Return mvarShortTooltip
    End Get
  End Property

  Public Overridable ReadOnly Property AssemblyName() As String
    Get
      Return "SeltaFen"
    End Get
  End Property

  ''' <summary>
  ''' Returns an index in both cases: the new item's position when it was appended, or the first
  ''' stored item with the same name. For example, with "Sales" at index 0, adding "SALES" stores
  ''' nothing and returns 0.
  ''' </summary>
  Public Shadows Function Add(ByVal MyCategory As T) As Integer
    If CheckingExistingItem(MyCategory.ItemName) = False Then
      ' Inserting at Count appends, so the new item's index is Count - 1 once the insert is done.
      Me.Insert(Me.Count, MyCategory)
      Return Me.Count - 1
    Else
      ' Looks up the stored item whose name matched, ignoring case.
      Add = Me.FindIndex(Function(oTmpO As T) oTmpO.ItemName.ToUpper.Equals(MyCategory.ItemName.ToUpper))
    End If
  End Function
  ''' <summary>
  ''' Scans linearly and compares upper-cased names, so "abc" and "ABC" count as the same key; an
  ''' empty collection gives False.
  ''' </summary>
  Public Overridable Function CheckingExistingItem(ByVal Key As String) As Boolean
    Dim oTmpO As IBaseObject
    If Me.Count <= 0 Then
      Return False
    Else
      For Each oTmpO In Me
        If oTmpO.ItemName.ToUpper.Equals(Key.ToUpper) Then
          Return True
        End If
      Next
      Return False
    End If
  End Function
  ''' <summary>
  ''' Returns the first item whose name matches regardless of case, or Nothing when none does.
  ''' </summary>
  Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As IBaseObject
    Get
      Dim oTmpO As IBaseObject
      If Me.Count <= 0 Then
        Return Nothing
      Else
        For Each oTmpO In Me
          If oTmpO.ItemName.ToUpper.Equals(Mykey.ToUpper) Then
            Return oTmpO
          End If
        Next
        Return Nothing
      End If

    End Get
  End Property
End Class
