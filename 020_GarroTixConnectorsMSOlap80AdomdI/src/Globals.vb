' Shared OLAP definitions: a generic element list type and a class of constants. The constants
' give defaults for thresholds, timeouts and HTTP access, tokens for building and parsing member
' unique names, scope codes and cube type labels.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

''' <summary>
''' Items are stored as IBaseOlapElement; T only restricts which type argument can be used and does
''' not narrow what Add accepts.
''' </summary>
Public Class OlapElementList(Of T As IBaseOlapElement)
    Inherits List(Of IBaseOlapElement)
    Implements IOlapElementList

End Class

Public Class Globals
    Public Const LARGE_LEVEL_TRESHOLD As String = "Large Level Treshold"
    ''' <summary>
    ''' Default value paired with the LARGE_LEVEL_TRESHOLD setting name above.
    ''' </summary>
    Public Const DEFAULT_LARGE_LEVEL_TRESHOLD As Integer = 100
    Public Const DEFAULT_OLAP_CONNECTION_TIMEOUT As Integer = 60
    Public Const DEFAULT_WRITEBACK_TIMEOUT As Integer = 60
    Public Const DEFAULT_HTTP_URL As String = "Msolap.asp"
    Public Const DEFAULT_HTTP_PORT As Integer = 80
    Public Const DEFAULT_SSL_PORT As Integer = 443
    Public Const DATAMEMBER_TOKEN As String = ".DATAMEMBER"
    ''' <summary>
    ''' Joins the bracketed parts of an MDX unique name, as in [Dim].[Member]; the extended form
    ''' "].&amp;[" is used where a part is referenced by its key.
    ''' </summary>
    Public Const MEMBER_SEPARATOR As String = "].["
    Public Const MEMBER_SEPARATOR_EXTENDED As String = "].&["
    Public Const TOKEN_MEASURES_LEVEL_CAPTION As String = "MeasuresLevel"
    Public Const TOKEN_MEASURES_LEVEL_UNIQUE_NAME As String = "[Measures].[MeasuresLevel]"
    'Default configuration element that holds member alert threshold value
    Public Const DEFAULT_MEMBER_ALERT As Integer = 1000
    ''' <summary>
    ''' Zero is used as the alert value meaning no member-count limit.
    ''' </summary>
    Public Const UNLIMITED_MEMBER_ALERT As Integer = 0
    'cube security - 'used in security rights for MdsetComIface.DisaggregateAction 
    Public Const MDSET_SCOPE_GLOBAL As Integer = 1
    Public Const MDSET_SCOPE_SESSION As Integer = 2
    Public Const INITIAL_CATALOG As String = "Initial Catalog"
    ' dimension type 
    Public Const DIMENSION_CUBE As String = "DIMENSION"
    Public Const STANDARD_CUBE As String = "CUBE"
    Public Const VIRTUAL_CUBE As String = "VIRTUAL CUBE"
    Public Const MEMORY_CUBE As String = "MEMORY CUBE"
End Class
