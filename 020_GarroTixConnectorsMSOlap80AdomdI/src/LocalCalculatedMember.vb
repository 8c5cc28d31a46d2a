' Models two kinds of client-side calculated objects for an OLAP cube browser: a calculated member
' placed under a parent member, and a named calculated set tied to a hierarchy. Each one keeps an
' expression, include and visible flags, and catalog-origin flags. Each finds its dimension, cube,
' database, server and client by walking up from its parent member or hierarchy. The expression
' properties emit pipe-separated MDX fragments (MEMBER ... AS, SET ... AS, or an AGGREGATE member)
' for a WITH clause. Tooltips are cached in the inherited mvarShortTooltip field and rebuilt once
' it is emptied, using the language read from the main form.
Option Explicit On
Option Strict On
Option Compare Binary

''' <summary>
''' A calculated member defined under an existing member. Its level, hierarchy, dimension and the
''' objects above them all come from that parent member.
''' </summary>
Public Class LocalCalculatedMember
    Inherits BaseOlapElement
    Implements IHierarchy
    Implements ILocalization

#Region "Declarations"
    ''' <summary>
    ''' Anchor for every navigation property below; may be replaced later through SetParent.
    ''' </summary>
    Private mvarParentMember As Member
    Private mvarExpression As String
    ''' <summary>
    ''' Set by callers to mark where the definition came from. Clone copies both origin flags across
    ''' unchanged.
    ''' </summary>
    Private mvarIsItDesignerLocalObject As Boolean = False
    Private mvarIsItMasterCatalogObject As Boolean = False
    ''' <summary>
    ''' New members start included and visible; Clone copies both flags.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True
    ''' <summary>
    ''' Starts as ENGLISH, so the first tooltip read only switches culture if the main form reports
    ''' another language.
    ''' </summary>
    Private mvarSelectedLanguage As Constants.LanguageEnum = Constants.LanguageEnum.ENGLISH
    ''' <summary>
    ''' Stays Nothing until SelectedLanguage first changes to a new value.
    ''' </summary>
    Private mvarCulture As Globalization.CultureInfo
#End Region 'Declarations

#Region "Methods "
    ''' <summary>
    ''' Starts with an empty expression, so WithMemberExpression returns "" until Expression is
    ''' assigned.
    ''' </summary>
    Public Sub New(ByRef MyParentMember As Member)
        MyBase.New()
        mvarParentMember = MyParentMember
        mvarExpression = String.Empty
    End Sub

    ''' <summary>
    ''' Re-homes the member under another parent. The cached tooltip is not rebuilt here;
    ''' ResetToolTip does that.
    ''' </summary>
    Friend Sub SetParent(ByRef MyParent As Member)
        mvarParentMember = MyParent
    End Sub

    ''' <summary>
    ''' Rebuilds the cached tooltip in a longer format that includes the expression. Because the
    ''' result is non-empty, ShortTooltip returns it unchanged until a language switch clears the
    ''' cache. With no parent, the previous cached text is left untouched.
    ''' </summary>
    Friend Sub ResetToolTip()

        If ParentMember IsNot Nothing Then

            mvarShortTooltip = ""
            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbNewLine
            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Me.Dimension.Name & vbNewLine
            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & ": " & Me.Heirarchy.Name & vbNewLine
            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_LEVEL & ": " & Me.Level.Name & vbNewLine
            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_PARENT & ": " & ParentMember.Name & vbNewLine
            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_EXPRESSION & ": " & vbNewLine
            ' Expressions over 500 characters are cut to their first 500 characters plus "...", so
            ' a 650-character expression shows 500 characters and the ellipsis.
            If Expression.Length > 500 Then
                mvarShortTooltip &= Expression.Substring(0, System.Math.Min(500, Expression.Length)) & "..."
            Else
                mvarShortTooltip &= Expression
            End If
        End If
    End Sub
#End Region 'Methods 

#Region " Properties "

    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(Value As Boolean)
            mvarVisible = Value
        End Set
    End Property

    Public Property IsItMasterCatalogObject() As Boolean
        Get
            Return mvarIsItMasterCatalogObject
        End Get
        Set(Value As Boolean)
            mvarIsItMasterCatalogObject = Value
        End Set
    End Property

    Public Property IsItDesignerLocalObject() As Boolean
        Get
            Return mvarIsItDesignerLocalObject
        End Get
        Set(Value As Boolean)
            mvarIsItDesignerLocalObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Tags this element for code that handles the base element type.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.LocalCalculatedMemberDefinition
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing: a stored Nothing is swapped for an empty string on read, so callers
    ''' can use Length and comparisons directly.
    ''' </summary>
    Public Property Expression() As String
        Get
            If mvarExpression Is Nothing Then mvarExpression = String.Empty
            Return mvarExpression
        End Get
        Set(ByVal Value As String)
            mvarExpression = Value
        End Set
    End Property

    ''' <summary>
    ''' Produces tokens separated by "|". For example, UniqueName "[Measures].[X]" with Expression
    ''' "A+B" gives "MEMBER|[Measures].[X]|AS|'|A+B|'|". Returns an empty string when there is no
    ''' parent or no expression, so the member adds nothing to the query.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression() As String
        Get
            Dim Sql As String = String.Empty
            If ParentMember Is Nothing Then Return Sql
            If Expression = "" Then Return Sql
            Sql &= "MEMBER|"
            Sql &= UniqueName & "|"
            Sql &= "AS|"
            Sql &= "'|" & Expression & "|'|"
            Return Sql
        End Get
    End Property

    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Server.ServerType
        End Get
    End Property

    Public ReadOnly Property ParentMember() As Member
        Get
            Return mvarParentMember
        End Get
    End Property

    ''' <summary>
    ''' These navigation properties read through mvarParentMember and so expect a parent to be set.
    ''' ResetToolTip, ShortTooltip and WithMemberExpression check for a parent before using them.
    ''' </summary>
    Public ReadOnly Property Level() As Level
        Get
            Return mvarParentMember.Level
        End Get
    End Property

    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarParentMember.Heirarchy
        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarParentMember.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarParentMember.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarParentMember.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarParentMember.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarParentMember.Client
        End Get
    End Property

    ''' <summary>
    ''' Required by ILocalization but does nothing; language changes are handled in SelectedLanguage
    ''' and ShortTooltip.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub


    ''' <summary>
    ''' Maps the chosen language to a CultureInfo held in mvarCulture. ShortTooltip then applies
    ''' that culture to the localization resources.
    ''' </summary>
    Public Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(Value As Constants.LanguageEnum)
            ' Setting the current value again is a no-op, so mvarCulture is not rebuilt
            ' needlessly.
            If mvarSelectedLanguage = Value Then Return
            mvarSelectedLanguage = Value
            If mvarCulture Is Nothing Then
                mvarCulture = Globalization.CultureInfo.CurrentCulture
                mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
            End If
            ' CreateSpecificCulture("") yields the invariant culture for ENGLISH. A value not
            ' listed here keeps whatever culture was set before.
            Select Case mvarSelectedLanguage
                Case Constants.LanguageEnum.ENGLISH
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                Case Constants.LanguageEnum.CROATIAN
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                Case Constants.LanguageEnum.FRENCH
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                Case Constants.LanguageEnum.GERMAN
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                Case Constants.LanguageEnum.SPANISH
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Reads the SelectedLanguage property of the open form named "FormMain" through reflection.
    ''' When it differs from this member's language, the culture is switched and the cache is
    ''' cleared. Any failure, such as no form by that name or no such property, is swallowed and the
    ''' cached text is kept.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip As String
        Get
            Try
                Dim FormMain = System.Windows.Forms.Application.OpenForms("FormMain")
                Dim Lang As Object
                Dim LangValue As Constants.LanguageEnum
                Dim L As System.Reflection.PropertyInfo
                L = FormMain.GetType.GetProperty("SelectedLanguage")
                Lang = L.GetValue(FormMain, Nothing)
                LangValue = CType(Lang, Constants.LanguageEnum)
                If LangValue <> SelectedLanguage Then
                    SelectedLanguage = LangValue
                    ' Sets the culture on the resource class as a whole, so other objects reading
                    ' these resources also get the new language.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    ' Clearing the cache forces the rebuild below in the new language.
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try
            ' Rebuilds only when the cache is empty, so text set by ResetToolTip or an earlier
            ' read is returned as is.
            If mvarShortTooltip.Equals(String.Empty) Then
                If ParentMember IsNot Nothing Then
                    ' Gets the five labels padded to a common width so the colons line up.
                    Dim PropertyValues As String() = Me.ReturnCorrectedToolTipTExt()
                    ' Fewer or more than five labels, for example when a label itself contains
                    ' "||", falls back to unpadded labels with " : " separators.
                    If PropertyValues.Length = 5 Then
                        mvarShortTooltip &= PropertyValues(0) & ": " & Name & vbNewLine
                        mvarShortTooltip &= PropertyValues(1) & ": " & Me.Dimension.Name & vbNewLine
                        mvarShortTooltip &= PropertyValues(2) & ": " & Me.Heirarchy.Name & vbNewLine
                        mvarShortTooltip &= PropertyValues(3) & ": " & Me.Level.Name & vbNewLine
                        mvarShortTooltip &= PropertyValues(4) & ": " & ParentMember.Name
                    Else
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_NAME & " : " & Name & vbNewLine
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DIMENSION & " : " & Me.Dimension.Name & vbNewLine
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & " : " & Me.Heirarchy.Name & vbNewLine
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_LEVEL & " : " & Me.Level.Name & vbNewLine
                        ' In the fallback format, the parent's name appears under the unique-name
                        ' label.
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME & " : " & ParentMember.Name
                    End If
                    mvarShortTooltip &= vbNewLine
                    mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_EXPRESSION & vbNewLine & "-----------------" & vbNewLine
                    ' Unlike ResetToolTip, a long expression here keeps only its first 100
                    ' characters. A 650-character expression therefore shows 100 characters plus
                    ' "...", while one of exactly 500 characters is shown whole.
                    If Expression.Length > 500 Then
                        mvarShortTooltip &= Expression.Substring(0, System.Math.Min(100, Expression.Length)) & "..."
                    Else
                        mvarShortTooltip &= Expression
                    End If
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property
    ''' <summary>
    ''' Joins the five localized labels with "||", splits them back into an array and pads each
    ''' label to the longest one plus two spaces. For example, "Name" (4) and "Dimension" (9) become
    ''' "Name" plus 7 spaces and "Dimension" plus 2 spaces. Any exception is swallowed and the array
    ''' is returned as far as it got.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()
        Dim ReturnArray As String()
        Try
            Dim Language = My.Resources.CubePlayerLocalization.Z00001_NAME & "||" & _
                    My.Resources.CubePlayerLocalization.Z00001_DIMENSION & "||" & _
                    My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & "||" & _
                    My.Resources.CubePlayerLocalization.Z00001_LEVEL & "||" & _
                    My.Resources.CubePlayerLocalization.Z00001_PARENT
            Dim M As Integer
            Dim LongestString As String = ""
            ReturnArray = Split(Language, "||")
            For Each S As String In ReturnArray
                If S.Length > LongestString.Length Then
                    LongestString = S
                End If
            Next
            M = 0
            Dim CurrentCorrectionString As String = ""
            Dim CorrectionString As String = "  "
            For K As Integer = 0 To ReturnArray.Length - 1
                ' M is how many characters shorter this label is than the longest; the longest
                ' label gets M = 0 and only the two base spaces.
                M = LongestString.Length - ReturnArray(K).Length
                CorrectionString = "  "
                For J As Integer = 0 To M - 1
                    CorrectionString &= " "
                Next
                ReturnArray(K) &= CorrectionString
            Next

        Catch ex As Exception
        End Try
        Return ReturnArray
    End Function

    ''' <summary>
    ''' Builds a new member from InputLCM rather than from Me, under the same parent. Name and
    ''' Caption both become Mname, while UniqueName is copied from the source, so both objects share
    ''' a unique name. The cached tooltip is not copied and is rebuilt on first read.
    ''' </summary>
    Public Function Clone(InputLCM As LocalCalculatedMember, ByVal Mname As String) As LocalCalculatedMember
        Dim LLA As New LocalCalculatedMember(InputLCM.ParentMember)
        LLA.Name = Mname
        LLA.Caption = Mname
        LLA.IsItMasterCatalogObject = InputLCM.IsItMasterCatalogObject
        LLA.IsItDesignerLocalObject = InputLCM.IsItDesignerLocalObject
        LLA.Expression = InputLCM.Expression
        LLA.DisplayType = InputLCM.DisplayType
        LLA.UniqueName = InputLCM.UniqueName
        LLA.IsIncluded = InputLCM.IsIncluded
        LLA.IsVisible = InputLCM.IsVisible
        Return LLA
    End Function

    ''' <summary>
    ''' Wraps a plain member as a calculated member: the member itself becomes the parent and its
    ''' caption is reused. The expression stays empty, so WithMemberExpression yields nothing until
    ''' one is assigned.
    ''' </summary>
    Public Function CloneFromMember(InputLCM As Member, ByVal Mname As String) As LocalCalculatedMember
        Dim LLA As New LocalCalculatedMember(InputLCM)
        LLA.Name = Mname
        LLA.Caption = InputLCM.Caption

        Return LLA
    End Function

#End Region 'Properties 
End Class

''' <summary>
''' A calculated set bound to a hierarchy, which is the anchor for its dimension, cube, database,
''' server and client. It can be emitted either as a named SET or as an AGGREGATE member for
''' filtering.
''' </summary>
Public Class LocalCalculatedSet
    Inherits BaseOlapElement
    Implements IHierarchy
    Implements ILocalization

#Region "Declarations"
    Private mvarHeirarchy As Heirarchy
    Private mvarExpression As String
    Private mvarIsItDesignerLocalObject As Boolean = False
    Private mvarIsItMasterCatalogObject As Boolean = False
    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True
    Private mvarSelectedLanguage As Constants.LanguageEnum = Constants.LanguageEnum.ENGLISH
    Private mvarCulture As Globalization.CultureInfo
#End Region 'Declarations

#Region "Methods "
    ''' <summary>
    ''' Starts with an empty expression, so both query-fragment properties return "" until
    ''' Expression is assigned.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        MyBase.New()
        mvarHeirarchy = MyHeirarchy
        mvarExpression = String.Empty
    End Sub
#End Region 'Methods 


#Region " Properties "
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(Value As Boolean)
            mvarVisible = Value
        End Set
    End Property


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.LocalCalculatedSetDefinition
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing; a stored Nothing is replaced by an empty string on read.
    ''' </summary>
    Public Property Expression() As String
        Get
            If mvarExpression Is Nothing Then mvarExpression = ""
            Return mvarExpression
        End Get
        Set(ByVal Value As String)
            mvarExpression = Value
        End Set
    End Property

    Public Property IsItDesignerLocalObject() As Boolean
        Get
            Return mvarIsItDesignerLocalObject
        End Get
        Set(Value As Boolean)
            mvarIsItDesignerLocalObject = Value
        End Set
    End Property

    Public Property IsItMasterCatalogObject() As Boolean
        Get
            Return mvarIsItMasterCatalogObject
        End Get
        Set(Value As Boolean)
            mvarIsItMasterCatalogObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Strips the hierarchy prefix and every "]" from Name, then rebuilds the name under the
    ''' hierarchy with a trailing "|". With hierarchy "[Geo]", both "[Geo].[Top]" and "Top" become
    ''' "[Geo].[Top]|". An empty Name gives "".
    ''' </summary>
    Public ReadOnly Property AggregateName() As String
        Get
            Dim Sql As String
            Sql = Name
            If Sql <> "" Then
                Sql = Replace(Sql, Heirarchy.UniqueName & ".[", "")
                Sql = Replace(Sql, "]", "")
            End If
            If Sql <> "" Then Sql = Heirarchy.UniqueName & ".[" & Sql & "]|"
            Return Sql
        End Get
    End Property

    ''' <summary>
    ''' Emits "SET|[Name]|AS|'|expression|'||". The extra trailing "|" is appended after the closing
    ''' quote token. Returns "" when there is no hierarchy or no expression.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression() As String
        Get
            Dim Sql As String = ""
            If Heirarchy Is Nothing Then Return Sql
            If Expression = "" Then Return Sql
            Sql &= "SET|"
            Sql &= "[" & Name & "]|"
            Sql &= "AS|"
            Sql &= "'|" & Expression & "|'|"
            Sql &= "|"
            Return Sql
        End Get
    End Property

    ''' <summary>
    ''' Wraps the set as an AGGREGATE calculated member under the hierarchy. For example, hierarchy
    ''' "[Geo]", Name "Top" and Expression "A,B" give
    ''' "MEMBER|[Geo].[Top]|AS|'|AGGREGATE|(|{A,B}|)|'|". This differs from AggregateName, which
    ''' strips brackets from Name first.
    ''' </summary>
    Public ReadOnly Property WithFilterExpression() As String
        Get
            Dim Sql As String = String.Empty
            If Heirarchy Is Nothing Then Return Sql
            If Expression = "" Then Return Sql
            Sql &= "MEMBER|"
            Sql &= (Heirarchy.UniqueName + ".[" + Name + "]|")
            Sql &= "AS|"
            Sql &= "'|"
            Sql &= "AGGREGATE|"
            Sql &= "(|"
            Sql &= "{" + Expression + "}|"
            Sql &= ")|"
            Sql &= "'|"
            Return Sql
        End Get
    End Property


    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Server.ServerType
        End Get
    End Property

    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    ''' <summary>
    ''' These navigation properties read through mvarHeirarchy and so expect a hierarchy to be set;
    ''' the tooltip and expression properties check it first.
    ''' </summary>
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarHeirarchy.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarHeirarchy.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarHeirarchy.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarHeirarchy.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarHeirarchy.Client
        End Get
    End Property

    ''' <summary>
    ''' Required by ILocalization but does nothing; culture switching happens in SelectedLanguage
    ''' and ShortTooltip.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub


    ''' <summary>
    ''' Follows the same language-to-culture mapping as LocalCalculatedMember.SelectedLanguage;
    ''' unlisted values keep the previous culture.
    ''' </summary>
    Public Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(Value As Constants.LanguageEnum)
            If mvarSelectedLanguage = Value Then Return
            mvarSelectedLanguage = Value
            If mvarCulture Is Nothing Then
                mvarCulture = Globalization.CultureInfo.CurrentCulture
                mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
            End If
            Select Case mvarSelectedLanguage
                Case Constants.LanguageEnum.ENGLISH
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                Case Constants.LanguageEnum.CROATIAN
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                Case Constants.LanguageEnum.FRENCH
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                Case Constants.LanguageEnum.GERMAN
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                Case Constants.LanguageEnum.SPANISH
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Syncs the language from the "FormMain" form the same way as the member tooltip. A rebuilt
    ''' tooltip lists only name, dimension and hierarchy, with no expression and no padding.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip As String
        Get
            Try
                Dim FormMain = System.Windows.Forms.Application.OpenForms("FormMain")
                Dim Lang As Object
                Dim LangValue As Constants.LanguageEnum
                Dim L As System.Reflection.PropertyInfo
                L = FormMain.GetType.GetProperty("SelectedLanguage")
                Lang = L.GetValue(FormMain, Nothing)
                LangValue = CType(Lang, Constants.LanguageEnum)
                If LangValue <> SelectedLanguage Then
                    SelectedLanguage = LangValue
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try
            ' An empty cache with no hierarchy stays empty and is returned as "".
            If mvarShortTooltip.Equals(String.Empty) Then
                If Me.Heirarchy IsNot Nothing Then
                    mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbNewLine
                    mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Me.Dimension.Name & vbNewLine
                    mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & ": " & Me.Heirarchy.Name & vbNewLine
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property


    ''' <summary>
    ''' Writes a fixed English tooltip with hand-padded labels and the expression. Its non-empty
    ''' result is kept by ShortTooltip until a language switch clears it.
    ''' </summary>
    Friend Sub ResetToolTip()
        If Me.Heirarchy IsNot Nothing Then
            mvarShortTooltip = ""
            mvarShortTooltip &= "Name         : " & Name & vbNewLine
            mvarShortTooltip &= "Dimension  : " & Me.Dimension.Name & vbNewLine
            mvarShortTooltip &= "Hierarchy   : " & Me.Heirarchy.Name & vbNewLine
            mvarShortTooltip &= "Expression : " & vbNewLine
            ' Expressions over 500 characters are cut to 500 characters plus "...".
            If Expression.Length > 500 Then
                mvarShortTooltip &= Expression.Substring(0, System.Math.Min(500, Expression.Length)) & "..."
            Else
                mvarShortTooltip &= Expression
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies InputLCM, not Me, into a new set on the same hierarchy. The new set takes Mname as
    ''' both Name and Caption and keeps the source's UniqueName and flags.
    ''' </summary>
    Public Function Clone(InputLCM As LocalCalculatedSet, ByVal Mname As String) As LocalCalculatedSet
        Dim LLA As New LocalCalculatedSet(InputLCM.Heirarchy)
        LLA.Name = Mname
        LLA.Caption = Mname
        LLA.IsItMasterCatalogObject = InputLCM.IsItMasterCatalogObject
        LLA.IsItDesignerLocalObject = InputLCM.IsItDesignerLocalObject
        LLA.Expression = InputLCM.Expression
        LLA.DisplayType = InputLCM.DisplayType
        LLA.UniqueName = InputLCM.UniqueName
        LLA.IsIncluded = InputLCM.IsIncluded
        LLA.IsVisible = InputLCM.IsVisible
        Return LLA
    End Function

#End Region ' Properties
End Class
