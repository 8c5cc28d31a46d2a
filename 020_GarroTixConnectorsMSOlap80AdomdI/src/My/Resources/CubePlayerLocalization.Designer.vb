Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class CubePlayerLocalization
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CubePlayerLocalization", GetType(CubePlayerLocalization).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Aggregate.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_AGGREGATE() As String
            Get
                Return ResourceManager.GetString("Z00001_AGGREGATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Caption.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z00001_CAPTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connected.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_CONECTED() As String
            Get
                Return ResourceManager.GetString("Z00001_CONECTED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cube name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_CUBE_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_CUBE_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Database name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DATABASE_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_DATABASE_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Description.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("Z00001_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dimension.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00001_DIMENSION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dimensions.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_DIMENSIONS_COUNT() As String
            Get
                Return ResourceManager.GetString("Z00001_DIMENSIONS_COUNT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Expression.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("Z00001_EXPRESSION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Folder.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_FOLDER() As String
            Get
                Return ResourceManager.GetString("Z00001_FOLDER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_GROUP() As String
            Get
                Return ResourceManager.GetString("Z00001_GROUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_HIERARCHIES_COUNT() As String
            Get
                Return ResourceManager.GetString("Z00001_HIERARCHIES_COUNT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00001_HIERARCHY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z00001_LEVEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z00001_MEASURE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Measure group.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEASURE_GROUP() As String
            Get
                Return ResourceManager.GetString("Z00001_MEASURE_GROUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Member.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z00001_MEMBER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Members.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00001_MEMBERS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Named Set.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("Z00001_NAMED_SET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Not connected.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_NOT_CONNECTED() As String
            Get
                Return ResourceManager.GetString("Z00001_NOT_CONNECTED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Origin.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_ORIGIN() As String
            Get
                Return ResourceManager.GetString("Z00001_ORIGIN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parent.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_PARENT() As String
            Get
                Return ResourceManager.GetString("Z00001_PARENT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Provider version.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_PROVIDER_VERSION() As String
            Get
                Return ResourceManager.GetString("Z00001_PROVIDER_VERSION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Scope.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_SCOPE() As String
            Get
                Return ResourceManager.GetString("Z00001_SCOPE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Server name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_SERVER_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_SERVER_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Server version.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_SERVER_VERSION() As String
            Get
                Return ResourceManager.GetString("Z00001_SERVER_VERSION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Type.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_TYPE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unique name.
        '''</summary>
        Friend Shared ReadOnly Property Z00001_UNIQUE_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_UNIQUE_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to After.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_AFTER() As String
            Get
                Return ResourceManager.GetString("Z00002_AFTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Before.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_BEFORE() As String
            Get
                Return ResourceManager.GetString("Z00002_BEFORE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Date.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_DATE() As String
            Get
                Return ResourceManager.GetString("Z00002_DATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Day.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_DAY() As String
            Get
                Return ResourceManager.GetString("Z00002_DAY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last period.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_LAST_PERIOD() As String
            Get
                Return ResourceManager.GetString("Z00002_LAST_PERIOD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Month.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_MONTH() As String
            Get
                Return ResourceManager.GetString("Z00002_MONTH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous month.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PREVIOUS_MONTH() As String
            Get
                Return ResourceManager.GetString("Z00002_PREVIOUS_MONTH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous quarter.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PREVIOUS_QUARTER() As String
            Get
                Return ResourceManager.GetString("Z00002_PREVIOUS_QUARTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous week.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PREVIOUS_WEEK() As String
            Get
                Return ResourceManager.GetString("Z00002_PREVIOUS_WEEK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Previous year.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_PREVIOUS_YEAR() As String
            Get
                Return ResourceManager.GetString("Z00002_PREVIOUS_YEAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This month.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_THIS_MONTH() As String
            Get
                Return ResourceManager.GetString("Z00002_THIS_MONTH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This quarter.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_THIS_QUARTER() As String
            Get
                Return ResourceManager.GetString("Z00002_THIS_QUARTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This week.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_THIS_WEEK() As String
            Get
                Return ResourceManager.GetString("Z00002_THIS_WEEK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This year.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_THIS_YEAR() As String
            Get
                Return ResourceManager.GetString("Z00002_THIS_YEAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Today.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_TODAY() As String
            Get
                Return ResourceManager.GetString("Z00002_TODAY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Year.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_YEAR() As String
            Get
                Return ResourceManager.GetString("Z00002_YEAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Yesterday.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_YESTERDAY() As String
            Get
                Return ResourceManager.GetString("Z00002_YESTERDAY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Year Month Day.
        '''</summary>
        Friend Shared ReadOnly Property Z00002_YMD() As String
            Get
                Return ResourceManager.GetString("Z00002_YMD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_ALL() As String
            Get
                Return ResourceManager.GetString("Z00003_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Average.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_AVERAGE() As String
            Get
                Return ResourceManager.GetString("Z00003_AVERAGE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to MTD.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_MTD() As String
            Get
                Return ResourceManager.GetString("Z00003_MTD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to QTD.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_QTD() As String
            Get
                Return ResourceManager.GetString("Z00003_QTD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sum.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_SUM() As String
            Get
                Return ResourceManager.GetString("Z00003_SUM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to WTD.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_WTD() As String
            Get
                Return ResourceManager.GetString("Z00003_WTD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to YTD.
        '''</summary>
        Friend Shared ReadOnly Property Z00003_YTD() As String
            Get
                Return ResourceManager.GetString("Z00003_YTD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_CANCEL() As String
            Get
                Return ResourceManager.GetString("Z00004_CANCEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Instance.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_INSTANCE() As String
            Get
                Return ResourceManager.GetString("Z00004_INSTANCE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_OK() As String
            Get
                Return ResourceManager.GetString("Z00004_OK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Password.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_PASSSWORD() As String
            Get
                Return ResourceManager.GetString("Z00004_PASSSWORD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Username.
        '''</summary>
        Friend Shared ReadOnly Property Z00004_USERNAME() As String
            Get
                Return ResourceManager.GetString("Z00004_USERNAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Aggregate.
        '''</summary>
        Friend Shared ReadOnly Property Z00005_AGGREGATE() As String
            Get
                Return ResourceManager.GetString("Z00005_AGGREGATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Expression.
        '''</summary>
        Friend Shared ReadOnly Property Z00005_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("Z00005_EXPRESSION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parallel periods.
        '''</summary>
        Friend Shared ReadOnly Property Z00005_PARALLEL_PERIODS() As String
            Get
                Return ResourceManager.GetString("Z00005_PARALLEL_PERIODS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Periods to date.
        '''</summary>
        Friend Shared ReadOnly Property Z00005_PERIODS_TO_DATE() As String
            Get
                Return ResourceManager.GetString("Z00005_PERIODS_TO_DATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Type.
        '''</summary>
        Friend Shared ReadOnly Property Z00005_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00005_TYPE", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
