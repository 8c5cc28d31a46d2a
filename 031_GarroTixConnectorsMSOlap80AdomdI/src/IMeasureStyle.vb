Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Public Interface IMeasureStyle

#Region " Properties "

    ''' <summary>
    ''' Read-only here. IsMeasureStyleDefined reports whether any measure style exists.
    ''' </summary>
    ReadOnly Property QueryMeasureStyles As QueryMeasureStyles
    ReadOnly Property IsMeasureStyleDefined As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Add Member\Measure Style.
    ''' </summary>
    ''' <remarks></remarks>
    Sub AddMeasureStyles(ByRef MyMembers As QueryMeasures)

    ''' <summary>
    ''' Remove Member Style.
    ''' </summary>
    ''' <remarks></remarks>
    Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True)

    ''' <summary>
    ''' Prepare compiled versions of member style.
    ''' </summary>
    ''' <param name="MyMembers"></param>
    ''' <remarks></remarks>
    Overloads Sub PrepareMeasureStyles(ByRef MyMembers As QueryMeasures)

    ''' <summary>
    ''' Get and Set exchange the measure styles as inner XML text.
    ''' </summary>
    Function GetMeasuresStyleInnerXML() As String

    ''' <summary>
    ''' The Boolean result must be checked by callers.
    ''' </summary>
    Function SetMeasuresStyleInnerXML(ByVal MyInnerXML As String) As Boolean

    ''' <summary>
    ''' Same get and set pair as above, for query member styles.
    ''' </summary>
    Function GetQueryMembersStyleInnerXML() As String

    Function SetQueryMembersStyleInnerXML(ByVal MyInnerXML As String) As Boolean

#End Region

End Interface
