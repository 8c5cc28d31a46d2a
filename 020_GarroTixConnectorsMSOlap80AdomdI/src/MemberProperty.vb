Option Strict On
Option Explicit On 
Imports System.ComponentModel

'conversions for the MemberPropertyValue with a custom class
Public Class MemberPropertyValueConverter
    Inherits System.ComponentModel.TypeConverter


    ''' -----------------------------------------------------------------------------
    ''' <summary>    Constructor for a new type converter. </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>    Returns true if can convert from (ie there's a "from" function present)</summary>
    ''' <param name="context">    Context for current object. </param>
    ''' <param name="sourceType">    Type of object to convert </param>
    ''' <returns>    If its possible to convert from sourceType to a MemberPropertyValue.Value, ie if there's a FromString function.</returns>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        ' Object is reported as convertible as well, but ConvertFrom only handles String
        ' itself and passes everything else to the base class.
        If sourceType.Equals(GetType(String)) = True Then
            Return True
        End If
        If sourceType.Equals(GetType(Object)) = True Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>    Returns true if can convert to (ie there's a "to" function present)</summary>
    ''' <param name="context">    Context for current object. </param>
    ''' <param name="destinationType">    The destination you're converting to </param>
    ''' <returns>    If its possible to convert from a MemberPropertyValue.Value to destinationType, ie if there's a ToString function.</returns>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType.Equals(GetType(String)) = True Then
            Return True
        End If
        If destinationType.Equals(GetType(Object)) = True Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Main guts of this class -- responsible for returning a new value
    ''' built from a given raw data (value) which is cast back to the
    ''' original data type before returning it.
    ''' </summary>
    ''' <param name="context">    Context for current object. </param>
    ''' <param name="culture">    Current culture in which this is operating in. </param>
    ''' <param name="value">    Value to operate on. </param>
    ''' <returns>    The resulting MemberPropertyValue.</returns>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        ' A value that cannot be cast to String is rethrown as InvalidCastException, with the
        ' value's text as the message. A value that can be cast but is not a String drops
        ' through to the base class.
        Try
            Dim strValue As String = CType(value, String)
            ' If thar was a string, just return it.
            If TypeOf (value) Is String Then
                Return strValue
            End If
        Catch
            Throw New InvalidCastException(value.ToString)
        End Try
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Main guts of this class -- responsible for returning
    ''' a new value built from a given MemberPropertyValue.Value (ie value)
    ''' which is cast back to the original data type before returning it.
    ''' </summary>
    ''' <param name="context">    Context for current object.</param>
    ''' <param name="culture">    Current culture in which this is operating in. </param>
    ''' <param name="value">    Value to operate on (MemberPropertyValue.Value).</param>
    ''' <param name="destinationType">    Type to return </param>
    ''' <returns>    The the corresponding string representing the value..</returns>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        ' A MemberPropertyValue yields the text of its wrapped Value, or an empty string when
        ' that is Nothing. A Nothing value throws NullReferenceException here.
        If destinationType.Equals(GetType(String)) = True Then
            Return value.ToString()
        End If
        If destinationType.Equals(GetType(Object)) = True Then
            Return value
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function


End Class
''' <summary>
''' The converter lets designers and property grids show and edit the value as text.
''' </summary>
<TypeConverter(GetType(MemberPropertyValueConverter))> _
Public Class MemberPropertyValue
    Public Value As Object = Nothing

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Object)
        Value = val
    End Sub

    ''' <summary>
    ''' Widening, so it applies implicitly even under Option Strict. A Nothing Value gives an
    ''' empty string. CStr throws InvalidCastException for objects it cannot turn into a string.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal v As MemberPropertyValue) As String
        Dim strValue As String = String.Empty
        If v.Value Is Nothing = False Then
            strValue = CStr(v.Value)
        End If
        Return strValue
    End Operator

    Public Shared Widening Operator CType(ByVal v As String) As MemberPropertyValue
        Return New MemberPropertyValue(v)
    End Operator

    ''' <summary>
    ''' Returns an empty string rather than Nothing when no value is held.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Value Is Nothing = False Then
            Return Value.ToString()
        End If
        Return String.Empty
    End Function
End Class
''' -----------------------------------------------------------------------------
''' Project	 : ZenlaTo
''' Class	 : Cube.MemberProperty
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Properties of a specific member
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class MemberProperty
    Inherits BaseObject
    Private mvarMember As Member
    Private mvarCaption As String
    ''' <summary>
    ''' Created up front, so Value never starts out as Nothing.
    ''' </summary>
    Private mvarValue As New MemberPropertyValue
    Public Sub New(ByRef MyMember As Member)
        mvarMember = MyMember
        mvarCaption = ""
    End Sub

#Region " Public Properties "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.MemberProperty
        End Get
    End Property
    Public ReadOnly Property Member() As Member
        Get
            Return mvarMember
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the level value for the member
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Level() As Level
        Get
            Return mvarMember.Level
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the heirarchy value for the member
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarMember.Heirarchy
        End Get
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Return the dimension value for the member
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarMember.Dimension
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarMember.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarMember.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarMember.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarMember.Client
        End Get
    End Property
#End Region
#Region " Public Private Variables Properties "
    Public Overrides Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    Public Overrides Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the MemberPropertyValue wrapper, not the raw value. The setter always
    ''' wraps what it is given, so assigning a MemberPropertyValue nests it inside a new one.
    ''' </summary>
    Public Property Value() As Object
        Get
            If mvarValue Is Nothing = True Then mvarValue = New MemberPropertyValue
            Return mvarValue
        End Get
        Set(ByVal Value As Object)
            mvarValue = New MemberPropertyValue(Value)
        End Set
    End Property


    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property

#End Region
#Region " Public Properties "
    ''' <summary>
    ''' True only when UniqueName exactly matches, with case, the parent level unique name
    ''' followed by ".[property name]". For example, "[Store].[City]" with property "Size" gives
    ''' "[Store].[City].[Size]". The result is False when there is no parent level or it has no
    ''' level properties.
    ''' </summary>
    Public ReadOnly Property IsUserDefined() As Boolean
        Get
            Dim index As Integer
            Dim MyTestName As String
            If mvarMember.ParentLevel Is Nothing = False AndAlso mvarMember.ParentLevel.LevelProperties.Count > 0 Then
                For index = 0 To (mvarMember.ParentLevel.LevelProperties.Count - 1)
                    MyTestName = ""
                    MyTestName &= mvarMember.ParentLevel.UniqueName & "."
                    MyTestName &= "["
                    MyTestName &= mvarMember.ParentLevel.LevelProperties.Item(index).Name
                    MyTestName &= "]"
                    If MyTestName.Equals(Me.UniqueName) = True Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Get
    End Property
#End Region
#Region " Public Methods "
    ''' <summary>
    ''' Builds a user-defined calculated measure that exposes this property's value. It returns
    ''' Nothing when the level, the cube's measure level, or its default measure groups are
    ''' missing or empty. The measure always belongs to the first default measure group.
    ''' </summary>
    Public Function GetMeasure() As Measure
        Dim MyMeasure As Measure
        Dim MyMeasureLevel As Level
        Dim MyMemberExpression As String = ""

        MyMeasure = Nothing
        MyMeasureLevel = Nothing
        'check to see that the level is gt nothing
        If Me.Level Is Nothing = True Then
            Return MyMeasure
        End If
        'get the measure level from the cube object
        MyMeasureLevel = Me.Level.Cube.MeasureLevel
        If MyMeasureLevel Is Nothing = True Then
            Return MyMeasure
        End If
        'return now if there are null measure groups 
        If MyMeasureLevel.DefaultMeasureGroups Is Nothing = True Then
            Return MyMeasure
        End If
        If MyMeasureLevel.DefaultMeasureGroups.Count <= 0 Then
            Return MyMeasure
        End If
        'set the measure up
        MyMeasure = New Measure(MyMeasureLevel.DefaultMeasureGroups.Item(0), MeasureScopeEnum.UserDefined)
        MyMeasure.OlapType = OlapType.Measure
        ' The " (MP)" suffix appears in the name, caption and unique name alike. For example,
        ' Name "Color" gives "Color (MP)" and "[Measures].[Color (MP)]".
        MyMeasure.Name = Me.Name & " (MP)"
        MyMeasure.UniqueName = "[Measures].[" & Me.Name & " (MP)]"
        MyMeasure.MemberCaption = Me.Name & " (MP)"
        ' Configured as a leaf: no children and never the default member.
        MyMeasure.MemberChildrenCardinality = 0
        MyMeasure.MemberDefault = False
        'set the member expression
        'test to see if an iif is needed
        If Me.Level.Heirarchy.IsParentChildHierarchy = True Then
            MyMemberExpression &= Me.Level.Heirarchy.UniqueName & ".CurrentMember.Properties(""" & Me.Name & """)"
            MyMemberExpression &= "|"
        Else
            MyMemberExpression &= "IIf|"
            MyMemberExpression &= "(|"
            MyMemberExpression &= Me.Level.Heirarchy.UniqueName & ".CurrentMember.Level.Name=""" & Me.Level.Name & """"
            MyMemberExpression &= ",|"
            MyMemberExpression &= Me.Level.Heirarchy.UniqueName & ".CurrentMember.Properties(""" & Me.Name & """)"
            ' For other levels, SQL Server 2000 gets an empty string as the IIf fallback, and
            ' other server types get NULL.
            If Me.Level.Server.ServerType = OlapServerType.MSOLAPServer_2000 Then
                MyMemberExpression &= ",""""|"
            Else
                MyMemberExpression &= ",NULL|"
            End If
            MyMemberExpression &= ")|"
        End If
        MyMeasure.MemberExpression = MyMemberExpression
        MyMeasure.MemberKey = ""
        MyMeasure.MemberIsPlaceholder = False
        MyMeasure.MemberIsData = False
        ' Marks the measure as derived from a member property rather than from cube data.
        MyMeasure.IsMemberProperty = True
        Return MyMeasure
    End Function
#End Region
End Class
