Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' Table style contract; it also carries the named style strings of IStyle.
''' </summary>
Public Interface IQueryTableStyle
    Inherits IStyle

#Region " Methods "

    ''' <summary>
    ''' Adds Member\Measure in the exceptional members (MemberProperty "_exception_style" exists).
    ''' </summary>
    ''' <param name="MyMember"></param>
    ''' <param name="MyMaxStyle"></param>
    ''' <param name="MyMinStyle"></param>
    ''' <param name="MyReCreate"></param>
    ''' <param name="mySave"></param>
    ''' <param name="UzmiM"></param>
    ''' <remarks></remarks>
    Sub AddExceptionMember(ByVal MyMember As QueryMeasure, ByVal MyMaxStyle As String, ByVal MyMinStyle As String, Optional ByVal MyReCreate As Boolean = False, Optional ByVal mySave As Boolean = False, Optional ByVal UzmiM As String = "")

    ''' <summary>
    ''' Remove all exceptional memebers
    ''' </summary>
    ''' <param name="mySave"></param>
    ''' <remarks></remarks>
    Sub RemoveExceptions(Optional ByVal mySave As Boolean = True)

    ''' <summary>
    ''' Return the MDX command.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetParameterMdx() As String

    ''' <summary>
    ''' Set Paramter MDX Command.
    ''' </summary>
    ''' <param name="MyMdx"></param>
    ''' <remarks></remarks>
    Sub SetParametersMdx(ByVal MyMdx As String)

    ''' <summary>
    ''' These match the IMeasureStyle signatures; IQueryBase inherits both, so keep them identical.
    ''' ByRef lets an implementation replace the caller's QueryMeasures reference.
    ''' </summary>
    Sub AddMeasureStyles(ByRef MyMembers As QueryMeasures)
    Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True)
    Overloads Sub PrepareMeasureStyles(ByRef MyMembers As QueryMeasures)

    Sub SetMeasureDisplayType(ByRef m As QueryMeasure)

    ''' <summary>
    ''' The caller picks T for the value stored under key by SetValue.
    ''' </summary>
    Function GetValue(Of T)(ByVal key As String) As T

    Sub SetValue(ByVal key As String, ByVal value As Object)

    Sub RemoveValue(ByVal key As String)

#End Region

End Interface
