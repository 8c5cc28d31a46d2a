Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Error parsing %s expression.
        '''</summary>
        Friend ReadOnly Property ErrorParsingExpression() As String
            Get
                Return ResourceManager.GetString("ErrorParsingExpression", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unclosed %s %s.
        '''</summary>
        Friend ReadOnly Property ErrorUnclosed() As String
            Get
                Return ResourceManager.GetString("ErrorUnclosed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Bracket %s closed in invalid block.
        '''</summary>
        Friend ReadOnly Property ErrorBracketClosedInInvalidBlock() As String
            Get
                Return ResourceManager.GetString("ErrorBracketClosedInInvalidBlock", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Bracket end %s without bracket start.
        '''</summary>
        Friend ReadOnly Property ErrorBracketEndWithoutBracketStart() As String
            Get
                Return ResourceManager.GetString("ErrorBracketEndWithoutBracketStart", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invalid expression %s.
        '''</summary>
        Friend ReadOnly Property ErrorInvalidExpression() As String
            Get
                Return ResourceManager.GetString("ErrorInvalidExpression", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invalid expression %s, expected %s.
        '''</summary>
        Friend ReadOnly Property ErrorInvalidExpressionExpected() As String
            Get
                Return ResourceManager.GetString("ErrorInvalidExpressionExpected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to %s is missing.
        '''</summary>
        Friend ReadOnly Property ErrorIsMissing() As String
            Get
                Return ResourceManager.GetString("ErrorIsMissing", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
