' Supplies localized user-interface texts as read-only shared String properties. Each property
' forwards one fixed key literal to ResourceManager.GetString together with resourceCulture. No
' property keeps state of its own or calls another, so they can be read in any order and any
' number of times, and each read performs a fresh lookup. When resourceCulture is Nothing,
' GetString uses the calling thread's CurrentUICulture. Two threads with different UI cultures can
' therefore get different texts from the same property at the same moment.
Namespace My.Resources
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
'' <summary>
''   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
'' </summary>
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Partial Friend Class CubePlayerLocalization

    ''' <summary>
    ''' Each property maps one name to one resource key. The key literal decides which text comes
    ''' back, not the property name. Renaming the property therefore leaves the lookup unchanged,
    ''' while changing the literal breaks the link to the resource entry. A new property needs a
    ''' matching entry in the neutral resources. If only translated sets hold it, any culture
    ''' without its own entry gets Nothing. Friend Shared makes the text reachable without an
    ''' instance, but only from inside this assembly.
    ''' </summary>
    Friend Shared ReadOnly Property Z00101_FORECAST_TYPE() As String
        Get
            ' The lookup runs on every read, and this property caches nothing. For a culture such
            ' as de-AT the search goes de-AT, then de, then the neutral resources, and the first
            ' set holding the key wins. A translated resource that lacks this key therefore yields
            ' the neutral text, so one form can show mixed languages without any error. If no set
            ' holds the key, the result is Nothing rather than an exception. Code that passes
            ' Nothing to String.Format as the format throws ArgumentNullException, and code that
            ' assigns it to a Text property shows an empty caption. If the entry exists but is not
            ' a string, GetString throws InvalidOperationException. If no neutral resources can be
            ' located at all, it throws MissingManifestResourceException, so every property here
            ' fails the same way.
            Return ResourceManager.GetString("Z00101_FORECAST_TYPE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The four keys beginning with Z00101 are separate entries. Their shared prefix groups them by
    ''' name only. A translation present for one of them says nothing about whether the other three
    ''' are translated.
    ''' </summary>
    Friend Shared ReadOnly Property Z00101_IF_STACKED() As String
        Get
            Return ResourceManager.GetString("Z00101_IF_STACKED", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The value comes from a method call at run time rather than from a literal. This property
    ''' therefore cannot appear where Visual Basic requires a constant expression, such as a Const
    ''' declaration, an optional parameter default or an attribute argument.
    ''' </summary>
    Friend Shared ReadOnly Property Z00101_SELECT() As String
        Get
            Return ResourceManager.GetString("Z00101_SELECT", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' A control caption assigned from this property keeps the text read at that moment. Changing
    ''' resourceCulture or the thread's UI culture later affects only later reads. Texts already
    ''' shown stay in the old language until they are assigned again.
    ''' </summary>
    Friend Shared ReadOnly Property Z00101_SHOW_LINES() As String
        Get
            Return ResourceManager.GetString("Z00101_SHOW_LINES", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The &amp; operator treats a Nothing result as an empty string, so a concatenated message
    ''' silently loses this part when the key is missing. Calling an instance method such as Trim on
    ''' that result throws NullReferenceException instead.
    ''' </summary>
    Friend Shared ReadOnly Property Z00102_ERROR_MC() As String
        Get
            Return ResourceManager.GetString("Z00102_ERROR_MC", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The first read for a given culture makes ResourceManager locate and cache the resource sets
    ''' of that culture and of each culture on its fallback chain. Later reads of this or any other
    ''' property for the same culture search those cached sets instead of loading them again.
    ''' </summary>
    Friend Shared ReadOnly Property Z00102_RA_VIEW() As String
        Get
            Return ResourceManager.GetString("Z00102_RA_VIEW", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Testing whether some text equals the value returned here works only in cultures whose entry
    ''' has exactly that wording. The same property yields a different string for each culture that
    ''' has its own entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00103_MC_OBJECT_NOT_FOUND() As String
        Get
            Return ResourceManager.GetString("Z00103_MC_OBJECT_NOT_FOUND", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00104_FILTER_AXIS() As String
        Get
            ' GetString matches whole keys only. Asking for Z00104_FILTER_AXIS never returns the
            ' entry stored under Z00104_FILTER_AXIS_1 or Z00104_FILTER_AXIS_2, even when the
            ' unsuffixed entry is absent from every set.
            Return ResourceManager.GetString("Z00104_FILTER_AXIS", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The numeric suffix makes this a separate key from Z00104_FILTER_AXIS. A missing entry here
    ''' returns Nothing rather than the unsuffixed text, and editing either text leaves the other
    ''' unchanged.
    ''' </summary>
    Friend Shared ReadOnly Property Z00104_FILTER_AXIS_1() As String
        Get
            Return ResourceManager.GetString("Z00104_FILTER_AXIS_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Suppose a translation exists for Z00104_FILTER_AXIS_1 but not for this key. A culture such
    ''' as fr then shows the translated first text beside the neutral text of this one, because
    ''' fallback is decided key by key.
    ''' </summary>
    Friend Shared ReadOnly Property Z00104_FILTER_AXIS_2() As String
        Get
            Return ResourceManager.GetString("Z00104_FILTER_AXIS_2", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Callers may write Z00104_FOLDER with or without the empty parentheses. Both forms run the
    ''' same getter, and neither form caches the text between reads.
    ''' </summary>
    Friend Shared ReadOnly Property Z00104_FOLDER() As String
        Get
            Return ResourceManager.GetString("Z00104_FOLDER", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00104_FOLDER_1() As String
        Get
            Return ResourceManager.GetString("Z00104_FOLDER_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The getter takes no culture argument, so it always looks up with resourceCulture. To fetch
    ''' this text for another culture, a caller has to call ResourceManager.GetString with the same
    ''' literal and its own CultureInfo.
    ''' </summary>
    Friend Shared ReadOnly Property Z00104_SUBTOTAL() As String
        Get
            Return ResourceManager.GetString("Z00104_SUBTOTAL", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' These properties include no Z00104_SUBTOTAL_1. Numbered keys need not run in sequence,
    ''' because the lookup treats every key as a name of its own and never derives one key from
    ''' another.
    ''' </summary>
    Friend Shared ReadOnly Property Z00104_SUBTOTAL_2() As String
        Get
            Return ResourceManager.GetString("Z00104_SUBTOTAL_2", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' GetString returns the stored entry as it is, without trimming or formatting. Leading or
    ''' trailing spaces and line breaks held in the entry reach the caller unchanged.
    ''' </summary>
    Friend Shared ReadOnly Property Z00105_MEASURE() As String
        Get
            Return ResourceManager.GetString("Z00105_MEASURE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00105_MEASURE_DATATYPE starts with the text of Z00105_MEASURE, yet the two lookups share
    ''' nothing. Removing the shorter entry does not make a read of it return the longer one.
    ''' </summary>
    Friend Shared ReadOnly Property Z00105_MEASURE_DATATYPE() As String
        Get
            Return ResourceManager.GetString("Z00105_MEASURE_DATATYPE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Reading this key and Z00105_MEASURE_DATATYPE in one place performs two lookups. If only one
    ''' of them is translated, the two results come from different sets in the fallback chain.
    ''' </summary>
    Friend Shared ReadOnly Property Z00105_MEASURE_DATATYPE_1() As String
        Get
            Return ResourceManager.GetString("Z00105_MEASURE_DATATYPE_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Each read repeats the lookup. A caller that needs this text many times, for example inside a
    ''' loop that fills a list, can read it once into a local variable, since the value changes only
    ''' with the culture used.
    ''' </summary>
    Friend Shared ReadOnly Property Z00105_MG_LOAD() As String
        Get
            Return ResourceManager.GetString("Z00105_MG_LOAD", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The property has only a getter, so assigning to it is a compile error. Its text can change
    ''' only through the resource entries, not at run time through this class.
    ''' </summary>
    Friend Shared ReadOnly Property Z00105_RA() As String
        Get
            Return ResourceManager.GetString("Z00105_RA", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00106_COMMENTS and Z00106_COMMENTS_1 are resolved separately with no shared state. Reading
    ''' them in either order gives the same two results.
    ''' </summary>
    Friend Shared ReadOnly Property Z00106_COMMENTS() As String
        Get
            Return ResourceManager.GetString("Z00106_COMMENTS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00106_COMMENTS_1() As String
        Get
            Return ResourceManager.GetString("Z00106_COMMENTS_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' A missing entry raises no error at the point of reading. The Nothing result surfaces later,
    ''' wherever the caller first uses it, which can be far from this lookup.
    ''' </summary>
    Friend Shared ReadOnly Property Z00106_COULDNOT_ADD_DYNAMIC() As String
        Get
            Return ResourceManager.GetString("Z00106_COULDNOT_ADD_DYNAMIC", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The lower-case letters after the prefix are part of the key, and every resource set must
    ''' spell them with the same case.
    ''' </summary>
    Friend Shared ReadOnly Property Z00106_CPanel() As String
        Get
            Return ResourceManager.GetString("Z00106_CPanel", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' When resourceCulture is CultureInfo.InvariantCulture, the search goes straight to the
    ''' neutral resources. Every translated entry for keys such as this one is then skipped.
    ''' </summary>
    Friend Shared ReadOnly Property Z00106_CPanel_Current() As String
        Get
            Return ResourceManager.GetString("Z00106_CPanel_Current", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00106_CPanel_Current_1() As String
        Get
            Return ResourceManager.GetString("Z00106_CPanel_Current_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' If a caller uses this text as a format string, braces in a translated entry that are not
    ''' placeholders must be doubled. Otherwise String.Format throws FormatException, and only in
    ''' that culture.
    ''' </summary>
    Friend Shared ReadOnly Property Z00107_MEASURE_FIRST() As String
        Get
            Return ResourceManager.GetString("Z00107_MEASURE_FIRST", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00107_MEASURE_SECOND() As String
        Get
            Return ResourceManager.GetString("Z00107_MEASURE_SECOND", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' In this class every property name equals its key literal letter for letter. A text search
    ''' for either string therefore finds both the property and its resource entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00107_MEASURE_SELECT() As String
        Get
            Return ResourceManager.GetString("Z00107_MEASURE_SELECT", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00107_MEASURE_SHOW_PAIR() As String
        Get
            Return ResourceManager.GetString("Z00107_MEASURE_SHOW_PAIR", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00108_PAIR() As String
        Get
            Return ResourceManager.GetString("Z00108_PAIR", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00108_TREND() As String
        Get
            Return ResourceManager.GetString("Z00108_TREND", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Four keys share the Z00109_GRAPH prefix. Code that chooses among them has to name each
    ''' property, since the class offers no way to build a key from parts.
    ''' </summary>
    Friend Shared ReadOnly Property Z00109_GRAPH_AREA() As String
        Get
            Return ResourceManager.GetString("Z00109_GRAPH_AREA", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00109_GRAPH_OTHER() As String
        Get
            Return ResourceManager.GetString("Z00109_GRAPH_OTHER", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00109_GRAPH_POLAR() As String
        Get
            Return ResourceManager.GetString("Z00109_GRAPH_POLAR", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00109_GRAPH_RADAR() As String
        Get
            Return ResourceManager.GetString("Z00109_GRAPH_RADAR", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Reading Z00110_TREND_AND_STACKED does not combine the texts of Z00108_TREND and
    ''' Z00101_IF_STACKED. It returns its own entry, which needs its own translations.
    ''' </summary>
    Friend Shared ReadOnly Property Z00110_TREND_AND_STACKED() As String
        Get
            Return ResourceManager.GetString("Z00110_TREND_AND_STACKED", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00110_TREND_AND_STACKED_1() As String
        Get
            Return ResourceManager.GetString("Z00110_TREND_AND_STACKED_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00111 keys are fetched one per property. A screen that shows all three makes
    ''' three lookups, and each follows the fallback chain on its own.
    ''' </summary>
    Friend Shared ReadOnly Property Z00111_CP_CONFIG() As String
        Get
            Return ResourceManager.GetString("Z00111_CP_CONFIG", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00111_CP_CONFIG_DESIGNER() As String
        Get
            Return ResourceManager.GetString("Z00111_CP_CONFIG_DESIGNER", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00111_CP_CONFIG_GENERAL() As String
        Get
            Return ResourceManager.GetString("Z00111_CP_CONFIG_GENERAL", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00112_FROZEN_ROWS_1 puts an underscore before its digit, while Z00114_DIMENSION1 does not.
    ''' Both patterns occur here, so a literal copied from a neighbouring key can name an entry that
    ''' no set holds.
    ''' </summary>
    Friend Shared ReadOnly Property Z00112_FROZEN_ROWS() As String
        Get
            Return ResourceManager.GetString("Z00112_FROZEN_ROWS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00112_FROZEN_ROWS_1() As String
        Get
            Return ResourceManager.GetString("Z00112_FROZEN_ROWS_1", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The Z00114 keys form the largest group here, ordered by key name. Moving a property within
    ''' the class has no effect on any lookup.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_ALL_MEMBER() As String
        Get
            Return ResourceManager.GetString("Z00114_ALL_MEMBER", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_COUNT_ATTRIBUTE_HIERARCHY() As String
        Get
            Return ResourceManager.GetString("Z00114_COUNT_ATTRIBUTE_HIERARCHY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_COUNT_CHILDE() As String
        Get
            Return ResourceManager.GetString("Z00114_COUNT_CHILDE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_COUNT_LEVEL() As String
        Get
            Return ResourceManager.GetString("Z00114_COUNT_LEVEL", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_COUNT_MEMBERS() As String
        Get
            Return ResourceManager.GetString("Z00114_COUNT_MEMBERS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_COUNT_USER_HIERARCHY() As String
        Get
            Return ResourceManager.GetString("Z00114_COUNT_USER_HIERARCHY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_DASHBOARDS() As String
        Get
            Return ResourceManager.GetString("Z00114_DASHBOARDS", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The literal is matched character for character against the resource entry. Changing the
    ''' spelling here alone stops the lookup from finding the entry, so the literal and every
    ''' resource file holding it have to change together.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_DEFAILT_ALL() As String
        Get
            Return ResourceManager.GetString("Z00114_DEFAILT_ALL", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00114_DEFAULT_MEMBER and Z00114_DEFAILT_ALL are spelled differently in their second word. A
    ''' search for one spelling does not find the other property or its entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_DEFAULT_MEMBER() As String
        Get
            Return ResourceManager.GetString("Z00114_DEFAULT_MEMBER", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_DESCRIPTION() As String
        Get
            Return ResourceManager.GetString("Z00114_DESCRIPTION", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_DESIGNERS() As String
        Get
            Return ResourceManager.GetString("Z00114_DESIGNERS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_DIMENSION() As String
        Get
            Return ResourceManager.GetString("Z00114_DIMENSION", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' This suffix has no underscore, so the key differs from Z00114_DIMENSION and from any
    ''' Z00114_DIMENSION_1. Only the exact literal here is looked up.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_DIMENSION1() As String
        Get
            Return ResourceManager.GetString("Z00114_DIMENSION1", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_DISPLAY_TYPE() As String
        Get
            Return ResourceManager.GetString("Z00114_DISPLAY_TYPE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_EDITORS() As String
        Get
            Return ResourceManager.GetString("Z00114_EDITORS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_FILE() As String
        Get
            Return ResourceManager.GetString("Z00114_FILE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_FORMAT_STRING() As String
        Get
            Return ResourceManager.GetString("Z00114_FORMAT_STRING", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_GROUP() As String
        Get
            Return ResourceManager.GetString("Z00114_GROUP", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00114_HIERARCHIES and Z00114_HIERARCHY differ only in their ending, and both keys exist. A
    ''' literal edited to the wrong one still resolves and returns the other text instead of
    ''' Nothing, so the slip shows no error.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_HIERARCHIES() As String
        Get
            Return ResourceManager.GetString("Z00114_HIERARCHIES", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_HIERARCHY() As String
        Get
            Return ResourceManager.GetString("Z00114_HIERARCHY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_LEVEL() As String
        Get
            Return ResourceManager.GetString("Z00114_LEVEL", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00114_LEVEL_DEPTH and Z00114_LEVEL_UNIQUE_NAME extend Z00114_LEVEL, yet each is looked up
    ''' by its full literal alone.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_LEVEL_DEPTH() As String
        Get
            Return ResourceManager.GetString("Z00114_LEVEL_DEPTH", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_LEVEL_UNIQUE_NAME() As String
        Get
            Return ResourceManager.GetString("Z00114_LEVEL_UNIQUE_NAME", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_LOCATION() As String
        Get
            Return ResourceManager.GetString("Z00114_LOCATION", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00114_MEMBER_END comes before Z00114_MEMBER_START because the properties follow key order,
    ''' not the order in which a caller might show them.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_MEMBER_END() As String
        Get
            Return ResourceManager.GetString("Z00114_MEMBER_END", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_MEMBER_START() As String
        Get
            Return ResourceManager.GetString("Z00114_MEMBER_START", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00114_NAME keys resolve independently. A culture can translate any subset of
    ''' them, and the rest fall back to the neutral text one by one.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_NAME() As String
        Get
            Return ResourceManager.GetString("Z00114_NAME", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_NAME_CAPTION() As String
        Get
            Return ResourceManager.GetString("Z00114_NAME_CAPTION", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_NAME_UNIQUE() As String
        Get
            Return ResourceManager.GetString("Z00114_NAME_UNIQUE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_PARENT() As String
        Get
            Return ResourceManager.GetString("Z00114_PARENT", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_PROPERTY() As String
        Get
            Return ResourceManager.GetString("Z00114_PROPERTY", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' This entry is localized like every other text. A culture-specific resource set can override
    ''' the neutral value, and the returned value follows resourceCulture or the thread's UI
    ''' culture.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_REG_URL() As String
        Get
            Return ResourceManager.GetString("Z00114_REG_URL", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_REGISTERED() As String
        Get
            Return ResourceManager.GetString("Z00114_REGISTERED", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_TYPE() As String
        Get
            Return ResourceManager.GetString("Z00114_TYPE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00114_URL and Z00114_REG_URL are distinct keys. Each returns only its own entry, whatever
    ''' the other holds.
    ''' </summary>
    Friend Shared ReadOnly Property Z00114_URL() As String
        Get
            Return ResourceManager.GetString("Z00114_URL", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_USE_DEFAULT_CREDENTIALS() As String
        Get
            Return ResourceManager.GetString("Z00114_USE_DEFAULT_CREDENTIALS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_WORK_GROUP() As String
        Get
            Return ResourceManager.GetString("Z00114_WORK_GROUP", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00114_WORKSPACE() As String
        Get
            Return ResourceManager.GetString("Z00114_WORKSPACE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' None of these getters catches an exception. An InvalidOperationException or
    ''' MissingManifestResourceException raised by GetString surfaces at the caller's line that
    ''' reads the property.
    ''' </summary>
    Friend Shared ReadOnly Property Z00115_USE_MG_DEFAULT() As String
        Get
            Return ResourceManager.GetString("Z00115_USE_MG_DEFAULT", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00115_USE_MP_IN_TOOLTIP_ALWAYS() As String
        Get
            Return ResourceManager.GetString("Z00115_USE_MP_IN_TOOLTIP_ALWAYS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00116_CONFIGURED_MASTER_CATALOGS() As String
        Get
            Return ResourceManager.GetString("Z00116_CONFIGURED_MASTER_CATALOGS", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Only an Is Nothing test tells a missing key apart from an entry that holds an empty string.
    ''' String.IsNullOrEmpty treats both alike.
    ''' </summary>
    Friend Shared ReadOnly Property Z00116_INVALID_NAME() As String
        Get
            Return ResourceManager.GetString("Z00116_INVALID_NAME", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00116_INVALID_NAME_1() As String
        Get
            Return ResourceManager.GetString("Z00116_INVALID_NAME_1", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00116_MC_IS_NOT_AVAILABLE() As String
        Get
            Return ResourceManager.GetString("Z00116_MC_IS_NOT_AVAILABLE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00116_OBJECTS_TO_EXPORT() As String
        Get
            Return ResourceManager.GetString("Z00116_OBJECTS_TO_EXPORT", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The trailing digits are part of the key. As far as the lookup is concerned, the keys ending
    ''' in 211 and 22 are unrelated, and neither falls back to the other.
    ''' </summary>
    Friend Shared ReadOnly Property Z00116_SERVER_DB_C_DOES_NOT_MATCH_211() As String
        Get
            Return ResourceManager.GetString("Z00116_SERVER_DB_C_DOES_NOT_MATCH_211", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00116_SERVER_DB_C_DOES_NOT_MATCH_22() As String
        Get
            Return ResourceManager.GetString("Z00116_SERVER_DB_C_DOES_NOT_MATCH_22", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' A single key under the Z00117 prefix follows the same rules as the grouped ones. Its prefix
    ''' has no meaning to ResourceManager.
    ''' </summary>
    Friend Shared ReadOnly Property Z00117_LOCALID() As String
        Get
            Return ResourceManager.GetString("Z00117_LOCALID", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00118 keys share the DESIGNER word with the Z00119 and Z00126 keys. The lookup
    ''' sees no grouping among them, only the exact strings.
    ''' </summary>
    Friend Shared ReadOnly Property Z00118_DESIGNER_LOCAL_MACHINE() As String
        Get
            Return ResourceManager.GetString("Z00118_DESIGNER_LOCAL_MACHINE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00118_DESIGNER_LOCAL_OBJECT() As String
        Get
            Return ResourceManager.GetString("Z00118_DESIGNER_LOCAL_OBJECT", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00118_DESIGNER_MASTER_OBJECT() As String
        Get
            Return ResourceManager.GetString("Z00118_DESIGNER_MASTER_OBJECT", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00119_DESIGNER_PAUSE_EXECUTION and Z00119_DESIGNER_PLAY_EXECUTION are separate entries. A
    ''' caller that switches between them reads one or the other on each change, and each read
    ''' repeats the lookup.
    ''' </summary>
    Friend Shared ReadOnly Property Z00119_DESIGNER_PAUSE_EXECUTION() As String
        Get
            Return ResourceManager.GetString("Z00119_DESIGNER_PAUSE_EXECUTION", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00119_DESIGNER_PLAY_EXECUTION() As String
        Get
            Return ResourceManager.GetString("Z00119_DESIGNER_PLAY_EXECUTION", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The same rule holds for this group of five keys. Literal and resource entries must change
    ''' together, and each numbered variant resolves on its own, with no fallback to the unnumbered
    ''' key.
    ''' </summary>
    Friend Shared ReadOnly Property Z00120_NOT_SUPORTED() As String
        Get
            Return ResourceManager.GetString("Z00120_NOT_SUPORTED", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00120_NOT_SUPORTED1() As String
        Get
            Return ResourceManager.GetString("Z00120_NOT_SUPORTED1", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00120_NOT_SUPORTED2() As String
        Get
            Return ResourceManager.GetString("Z00120_NOT_SUPORTED2", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00120_NOT_SUPORTED3() As String
        Get
            Return ResourceManager.GetString("Z00120_NOT_SUPORTED3", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00120_NOT_SUPORTED31() As String
        Get
            Return ResourceManager.GetString("Z00120_NOT_SUPORTED31", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The next key is this one plus the characters _IS. A literal cut short at PATH still finds
    ''' this shorter entry and returns its text instead of Nothing.
    ''' </summary>
    Friend Shared ReadOnly Property Z00121_DOCUMENTAION_FILE_PATH() As String
        Get
            Return ResourceManager.GetString("Z00121_DOCUMENTAION_FILE_PATH", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00121_DOCUMENTAION_FILE_PATH_IS() As String
        Get
            Return ResourceManager.GetString("Z00121_DOCUMENTAION_FILE_PATH_IS", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00122 keys are read independently, so a message assembled from several of them
    ''' can mix languages when only some are translated.
    ''' </summary>
    Friend Shared ReadOnly Property Z00122_SAVE_ABORTED() As String
        Get
            Return ResourceManager.GetString("Z00122_SAVE_ABORTED", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00122_SAVE_WRITE_PERMISSION() As String
        Get
            Return ResourceManager.GetString("Z00122_SAVE_WRITE_PERMISSION", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00122_SAVE_WRITE_PERMISSION_1() As String
        Get
            Return ResourceManager.GetString("Z00122_SAVE_WRITE_PERMISSION_1", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00123_CELL_PROPERTIES() As String
        Get
            Return ResourceManager.GetString("Z00123_CELL_PROPERTIES", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00124_DM_PLACE_HOLDERS() As String
        Get
            Return ResourceManager.GetString("Z00124_DM_PLACE_HOLDERS", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The Z00125 keys are three unrelated lookups. Their shared word SUBTOTALS and the
    ''' Z00104_SUBTOTAL keys share nothing at lookup time.
    ''' </summary>
    Friend Shared ReadOnly Property Z00125_OVERRIDE_CP_SUBTOTALS() As String
        Get
            Return ResourceManager.GetString("Z00125_OVERRIDE_CP_SUBTOTALS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00125_SUBTOTALS_ABOVE() As String
        Get
            Return ResourceManager.GetString("Z00125_SUBTOTALS_ABOVE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00125_SUBTOTALS_BELOW() As String
        Get
            Return ResourceManager.GetString("Z00125_SUBTOTALS_BELOW", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00126_DESIGNER_NEWWINDOW_QUERY() As String
        Get
            Return ResourceManager.GetString("Z00126_DESIGNER_NEWWINDOW_QUERY", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00127_DA_MODE, Z00127_DA_MODE_ON_OFF and Z00127_DA_MODE_RESTRICTION are each complete keys.
    ''' A shorter key here is never used as a fallback for a longer one.
    ''' </summary>
    Friend Shared ReadOnly Property Z00127_DA_MODE() As String
        Get
            Return ResourceManager.GetString("Z00127_DA_MODE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00127_DA_MODE_ON_OFF() As String
        Get
            Return ResourceManager.GetString("Z00127_DA_MODE_ON_OFF", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00127_DA_MODE_RESTRICTION() As String
        Get
            Return ResourceManager.GetString("Z00127_DA_MODE_RESTRICTION", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00127_OPEN_WITH() As String
        Get
            Return ResourceManager.GetString("Z00127_OPEN_WITH", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00127_OPEN_WITH_CONFIG() As String
        Get
            Return ResourceManager.GetString("Z00127_OPEN_WITH_CONFIG", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The two PERFORMANCE_SKIP keys differ only in COL and ROW. Swapping those three letters in a
    ''' literal returns the other text without any error.
    ''' </summary>
    Friend Shared ReadOnly Property Z00127_PERFORMANCE_SKIP_COL_AUTOSIZE() As String
        Get
            Return ResourceManager.GetString("Z00127_PERFORMANCE_SKIP_COL_AUTOSIZE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00127_PERFORMANCE_SKIP_ROW_AUTOSIZE() As String
        Get
            Return ResourceManager.GetString("Z00127_PERFORMANCE_SKIP_ROW_AUTOSIZE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00127_PERFORMANCE_TAB() As String
        Get
            Return ResourceManager.GetString("Z00127_PERFORMANCE_TAB", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Key matching is case-sensitive by default, so the mixed case in this literal has to match
    ''' the resource entry exactly. Changing the case of any letter makes the lookup return Nothing.
    ''' </summary>
    Friend Shared ReadOnly Property Z00127_PERFORMANCE_TAB_COLTreshold() As String
        Get
            Return ResourceManager.GetString("Z00127_PERFORMANCE_TAB_COLTreshold", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Same case rule as the column counterpart above. The two keys resolve independently, so a
    ''' text changed in one is not reflected in the other.
    ''' </summary>
    Friend Shared ReadOnly Property Z00127_PERFORMANCE_TAB_ROWTreshold() As String
        Get
            Return ResourceManager.GetString("Z00127_PERFORMANCE_TAB_ROWTreshold", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' This key writes TRESHOLDLEVEL in capitals, while its two neighbours use Treshold in mixed
    ''' case. Under case-sensitive matching each literal has to keep its own casing.
    ''' </summary>
    Friend Shared ReadOnly Property Z00127_PERFORMANCE_TAB_TRESHOLDLEVEL() As String
        Get
            Return ResourceManager.GetString("Z00127_PERFORMANCE_TAB_TRESHOLDLEVEL", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00127_TAB3 ends in a digit with no underscore, and no other Z00127_TAB key is numbered this
    ''' way. Only this exact literal finds its entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00127_TAB3() As String
        Get
            Return ResourceManager.GetString("Z00127_TAB3", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00128_APP() As String
        Get
            Return ResourceManager.GetString("Z00128_APP", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00128_APP_1() As String
        Get
            Return ResourceManager.GetString("Z00128_APP_1", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00128_APP_ERR() As String
        Get
            Return ResourceManager.GetString("Z00128_APP_ERR", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00128_BROWS_OR_OPEN and Z00128_BROWSE begin with different spellings of the same word. Each
    ''' literal matches only its own entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00128_BROWS_OR_OPEN() As String
        Get
            Return ResourceManager.GetString("Z00128_BROWS_OR_OPEN", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00128_BROWSE() As String
        Get
            Return ResourceManager.GetString("Z00128_BROWSE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00128_CONTENT() As String
        Get
            Return ResourceManager.GetString("Z00128_CONTENT", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00129_DB_APPLY keys differ by suffix alone. A caller picking between the ALL and
    ''' SINGLE texts has to read the matching property each time.
    ''' </summary>
    Friend Shared ReadOnly Property Z00129_DB_APPLY() As String
        Get
            Return ResourceManager.GetString("Z00129_DB_APPLY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00129_DB_APPLY_ALL() As String
        Get
            Return ResourceManager.GetString("Z00129_DB_APPLY_ALL", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00129_DB_APPLY_SINGLE() As String
        Get
            Return ResourceManager.GetString("Z00129_DB_APPLY_SINGLE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00130_ERROR_MASTER() As String
        Get
            Return ResourceManager.GetString("Z00130_ERROR_MASTER", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00131 keys share the word STATIC but are fetched separately. A missing
    ''' translation of one leaves the others unaffected.
    ''' </summary>
    Friend Shared ReadOnly Property Z00131_ERR_COULD_NOT_STATIC() As String
        Get
            Return ResourceManager.GetString("Z00131_ERR_COULD_NOT_STATIC", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00131_ERR_STATIC() As String
        Get
            Return ResourceManager.GetString("Z00131_ERR_STATIC", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00131_ERR_STATIC_NOT_VALID() As String
        Get
            Return ResourceManager.GetString("Z00131_ERR_STATIC_NOT_VALID", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00132_DIM_MES_AUTOMATIC() As String
        Get
            Return ResourceManager.GetString("Z00132_DIM_MES_AUTOMATIC", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00132_DIM_MES_AUTOMATIC and Z00132_DIM_MES_FILTERESBLE are the only Z00132 keys here. Each
    ''' is resolved by its exact literal.
    ''' </summary>
    Friend Shared ReadOnly Property Z00132_DIM_MES_FILTERESBLE() As String
        Get
            Return ResourceManager.GetString("Z00132_DIM_MES_FILTERESBLE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00133_CUBE_VIEW and Z00133_CUBE_VIEWS differ by one trailing letter, and both exist. A
    ''' literal typed with or without it still resolves, to the other entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00133_CUBE_VIEW() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEW", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_CUBE_VIEW_DEFAULT() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEW_DEFAULT", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_CUBE_VIEW_INCORRECT_NAME() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEW_INCORRECT_NAME", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_CUBE_VIEW_NAME_EXISTS() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEW_NAME_EXISTS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_CUBE_VIEW_NEW() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEW_NEW", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_CUBE_VIEWS() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEWS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_CUBE_VIEWS_MANAGE() As String
        Get
            Return ResourceManager.GetString("Z00133_CUBE_VIEWS_MANAGE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' A confirmation prompt built from this text goes through the same lookup. If neither the
    ''' culture's sets nor the neutral set holds the key, the prompt gets Nothing as its text.
    ''' </summary>
    Friend Shared ReadOnly Property Z00133_DELETE_QUESTION_NAMES() As String
        Get
            Return ResourceManager.GetString("Z00133_DELETE_QUESTION_NAMES", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00133_SAVE_CHANGES_QUESTION() As String
        Get
            Return ResourceManager.GetString("Z00133_SAVE_CHANGES_QUESTION", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The Z00134_CONFIG keys extend one another by suffix. Each property names its full key, and
    ''' none of them reads another's entry.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_CONFIG() As String
        Get
            Return ResourceManager.GetString("Z00134_CONFIG", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONFIG_CREATE_CONFIG_FILE() As String
        Get
            Return ResourceManager.GetString("Z00134_CONFIG_CREATE_CONFIG_FILE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONFIG_IMPORT_CONFIGURATION_FILE() As String
        Get
            Return ResourceManager.GetString("Z00134_CONFIG_IMPORT_CONFIGURATION_FILE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONFIG_INVALID_TYPE() As String
        Get
            Return ResourceManager.GetString("Z00134_CONFIG_INVALID_TYPE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONFIG_LOAD() As String
        Get
            Return ResourceManager.GetString("Z00134_CONFIG_LOAD", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONFIG_NEW() As String
        Get
            Return ResourceManager.GetString("Z00134_CONFIG_NEW", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONNECTION() As String
        Get
            Return ResourceManager.GetString("Z00134_CONNECTION", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00134_CONNECTION and Z00134_CONNECTIONS both exist. The singular and plural forms are
    ''' separate entries that each culture translates on its own.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_CONNECTIONS() As String
        Get
            Return ResourceManager.GetString("Z00134_CONNECTIONS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONTROL_PANEL() As String
        Get
            Return ResourceManager.GetString("Z00134_CONTROL_PANEL", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_CONTROL_PANELS() As String
        Get
            Return ResourceManager.GetString("Z00134_CONTROL_PANELS", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The Z00134_COPY keys are independent entries read one at a time. A dialog that uses several
    ''' of them performs one lookup per text shown.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_COPY_AND_REPLACE() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_AND_REPLACE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_BUT_KEEP_BOTH() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_BUT_KEEP_BOTH", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_CLICK_ITEM_TO_KEEP() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_CLICK_ITEM_TO_KEEP", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' If a caller passes this text to String.Format, every translation must keep the same
    ''' placeholder indexes as the neutral entry. An index beyond the supplied arguments throws
    ''' FormatException only in the cultures whose entry has it.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_COPY_DO_THIS_FOR_NEXT_N_CONFLICTS() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_DO_THIS_FOR_NEXT_N_CONFLICTS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_DONT_COPY() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_DONT_COPY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_FILE_WILL_BE_RENAMED() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_FILE_WILL_BE_RENAMED", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00134_COPY_ITEM and Z00134_COPY_NAME share their prefix with the other COPY keys, but the
    ''' lookup relates none of them to each other.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_COPY_ITEM() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_ITEM", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_NAME() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_NAME", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_NO_FILES_WILL_BE_CHANGED() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_NO_FILES_WILL_BE_CHANGED", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_REPLACE_THE_FILE() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_REPLACE_THE_FILE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_THERE_IS_ALREADY() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_THERE_IS_ALREADY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_COPY_TYPE() As String
        Get
            Return ResourceManager.GetString("Z00134_COPY_TYPE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_DELETE() As String
        Get
            Return ResourceManager.GetString("Z00134_DELETE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_DESIGNER_SETTING() As String
        Get
            Return ResourceManager.GetString("Z00134_DESIGNER_SETTING", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00134_DESIGNER_SETTING and Z00134_DESIGNER_SETTINGS differ only by the final letter. Both
    ''' resolve, so a wrong ending gives the other text rather than Nothing.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_DESIGNER_SETTINGS() As String
        Get
            Return ResourceManager.GetString("Z00134_DESIGNER_SETTINGS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_GRAPH_STYLE() As String
        Get
            Return ResourceManager.GetString("Z00134_GRAPH_STYLE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The same singular and plural pattern holds for Z00134_GRAPH_STYLE and Z00134_GRAPH_STYLES. A
    ''' caller has to pick the property whose entry fits the count shown.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_GRAPH_STYLES() As String
        Get
            Return ResourceManager.GetString("Z00134_GRAPH_STYLES", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_MASTER_CATALOGS() As String
        Get
            Return ResourceManager.GetString("Z00134_MASTER_CATALOGS", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_SAVE() As String
        Get
            Return ResourceManager.GetString("Z00134_SAVE", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00134_TABLE_STYLE() As String
        Get
            Return ResourceManager.GetString("Z00134_TABLE_STYLE", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00134_TABLE_STYLE and Z00134_TABLE_STYLES follow the same pattern. The lookup never
    ''' switches between singular and plural on its own.
    ''' </summary>
    Friend Shared ReadOnly Property Z00134_TABLE_STYLES() As String
        Get
            Return ResourceManager.GetString("Z00134_TABLE_STYLES", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' The three Z00135 keys share the word STRIPES. A caller reading all three performs three
    ''' lookups in the order it calls them.
    ''' </summary>
    Friend Shared ReadOnly Property Z00135_STRIPES() As String
        Get
            Return ResourceManager.GetString("Z00135_STRIPES", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00135_STRIPES_DATA() As String
        Get
            Return ResourceManager.GetString("Z00135_STRIPES_DATA", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00135_STRIPES_HIERARCHY() As String
        Get
            Return ResourceManager.GetString("Z00135_STRIPES_HIERARCHY", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Z00136_INSERT_EMPTY() As String
        Get
            Return ResourceManager.GetString("Z00136_INSERT_EMPTY", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' GetString does not turn escape sequences written as text into control characters. Any line
    ''' break in this entry reaches the caller exactly as the entry stores it.
    ''' </summary>
    Friend Shared ReadOnly Property Z00136_INSERT_VBCRLF() As String
        Get
            Return ResourceManager.GetString("Z00136_INSERT_VBCRLF", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Keys need no Z prefix, and STATUS_FINISHED shows this. ResourceManager accepts any string as
    ''' a key and gives its characters no meaning beyond exact matching.
    ''' </summary>
    Friend Shared ReadOnly Property STATUS_FINISHED() As String
        Get
            Return ResourceManager.GetString("STATUS_FINISHED", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property STATUS_CREATING_ERROR_INFO() As String
        Get
            Return ResourceManager.GetString("STATUS_CREATING_ERROR_INFO", resourceCulture)
        End Get
    End Property

    ''' <summary>
    ''' Z00082_EXPORT_TO_EXCEL sits after the higher-numbered keys. Its position in the class has no
    ''' effect on the lookup, which depends only on the literal.
    ''' </summary>
    Friend Shared ReadOnly Property Z00082_EXPORT_TO_EXCEL() As String
        Get
            Return ResourceManager.GetString("Z00082_EXPORT_TO_EXCEL", resourceCulture)
        End Get
    End Property
End Class
End Namespace
