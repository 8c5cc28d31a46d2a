' Holds one group of members for a measure on a table axis: their captions and unique names, a
' numeric value and the measure's name and caption. Each public constructor fills the two member
' lists from a different source, and three of them keep only members on the requested axis.
' UniqueName and Caption join those lists into single strings. ShortTooltip builds a multi-line
' text on first read and caches it.
Option Strict On
Option Explicit On 
Imports GarroTix.Strings
Imports GarroTix.Collections
Imports GarroTix.Common.Tooltips
Imports GarroTix.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.InputOutput.Cursors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Graphics3D
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Public Class GroupSetter
        'InstanceMembers ********************************************************
        Private mvarCaptions As New StringCollection
        ''' <summary>
        ''' The first three constructors add to this list and mvarCaptions in the same loop, so
        ''' index i in both refers to the same member.
        ''' </summary>
        Private mvarUniqueNames As New CPStrings
        Private mvarMeasureName As String = ""
        Private mvarMeasureCaption As String = ""
        Private mvarValue As Double = 0
        Private mvarAxisIndex As TableAxisIndexEnum 
        ''' <summary>
        ''' Cache for ShortTooltip. An empty string means it has not been built yet.
        ''' </summary>
        Private mvarShortTooltip As String = ""
        Private mvarIsItDummy As Boolean = False

        'Properties*************************************************************
        Public Property AxisIndex() As TableAxisIndexEnum
            Get
                Return mvarAxisIndex
            End Get
            Set(ByVal Value As TableAxisIndexEnum)
                mvarAxisIndex = Value
            End Set
        End Property
        Public ReadOnly Property UniqueName() As String
            Get
                ' Joins with a bare comma, so ["[A].[x]","[A].[y]"] gives "[A].[x],[A].[y]", and
                ' an empty list gives "". A separator is added only once Retval is non-empty, so
                ' an empty first name produces no leading comma.
                Dim I As Integer
                Dim Retval As String = ""
                For I = 0 To mvarUniqueNames.Count - 1
                    If Retval <> "" Then Retval &= ","
                    Retval &= mvarUniqueNames.Item(I)
                Next
                Return Retval
            End Get
        End Property


        Public Property Value() As Double
            Get
                Return mvarValue
            End Get
            Set(ByVal Value As Double)
                mvarValue = Value
            End Set
        End Property
        Public Property MeasureCaption() As String
            Get
                Return mvarMeasureCaption
            End Get
            Set(ByVal Value As String)
                mvarMeasureCaption = Value
            End Set
        End Property
        Public Property IsItDummy() As Boolean
            Get
                Return mvarIsItDummy
            End Get
            Set(ByVal Value As Boolean)
                mvarIsItDummy = Value
            End Set
        End Property
        Public Property MeasureName() As String
            Get
                Return mvarMeasureName
            End Get
            Set(ByVal Value As String)
                mvarMeasureName = Value
            End Set
        End Property
        Public Property UniqueNames() As GarroTix.Strings.CPStrings
            Get
                Return mvarUniqueNames
            End Get
            Set(ByVal Value As GarroTix.Strings.CPStrings)
                mvarUniqueNames = Value
            End Set
        End Property
        Public Property Captions() As StringCollection
            Get
                Return mvarCaptions
            End Get
            Set(ByVal Value As StringCollection)
                mvarCaptions = Value
            End Set
        End Property
        Public ReadOnly Property Caption() As String
            Get
                Dim Retval As String = ""
                Dim I As Integer
                ' Joins with ", ", so ["North","South"] gives "North, South". An empty or Nothing
                ' list gives "".
                If Not mvarCaptions Is Nothing AndAlso mvarCaptions.Count > 0 Then
                    For I = 0 To mvarCaptions.Count - 1

                        If Retval <> "" Then Retval &= ", "

                        Retval &= mvarCaptions.Item(I)
                    Next
                End If
                Return Retval 
            End Get
        End Property
        Public ReadOnly Property ShortTooltip() As String
            Get
                ' The text is built only while the cache is empty. After the first read, later
                ' changes to MeasureCaption, Value or Captions are not reflected.
                If mvarShortTooltip = "" Then
                    Dim I As Integer
                    mvarShortTooltip &= "Measure : " & MeasureCaption & vbCrLf
                    If mvarCaptions.Count > 0 Then
                        ' The "SUM OF" block and its indented member lines appear only when the
                        ' group has at least one caption.
                        mvarShortTooltip &= "SUM OF   : " & vbCrLf
                        For I = 0 To mvarCaptions.Count - 1
                            mvarShortTooltip &= "        " & mvarCaptions.Item(I) & vbCrLf
                        Next
                    End If
                    ' The "n" format uses the current culture's group separator and two decimals,
                    ' so 1234.5 shows as "1,234.50" under en-US.
                    mvarShortTooltip &= "Value  : " & Value.ToString("n")

                End If
                Return mvarShortTooltip 
            End Get
        End Property
        'Methods****************************************************************
        Private Sub New()
        End Sub 
        ''' <summary>
        ''' Keeps only the members whose TableAxisIndex equals MyAxisIndex, in enumeration order. A
        ''' Nothing or empty collection leaves the group with no members but still sets the measure
        ''' and axis.
        ''' </summary>
        Public Sub New(ByRef MyMembers As QueryTableParserMembers, ByVal MyMeasureName As String, ByVal MyAxisIndex As TableAxisIndexEnum)
            ' Runs the private parameterless constructor first. The field initializers have
            ' already created the empty lists that the loop adds to.
            MyClass.New()
            mvarMeasureName = MyMeasureName
            mvarAxisIndex = MyAxisIndex  
            If Not MyMembers Is Nothing AndAlso MyMembers.Count > 0 Then  
                Dim X As QueryTableParserMember 
                For Each X In MyMembers
                    If X.TableAxisIndex = MyAxisIndex Then
                        mvarCaptions.Add(X.Caption)
                        mvarUniqueNames.Add(X.UniqueName)
                    End If  
                Next
            End If  

        End Sub 
        ''' <summary>
        ''' Same filtering as the parser-members constructor, but reads MemberCaption and
        ''' MemberUniqueName from each report member.
        ''' </summary>
        Public Sub New(ByRef MyMembers As QueryStaticReportMembers, ByVal MyMeasureName As String, ByVal MyAxisIndex As TableAxisIndexEnum)
            MyClass.New()
            mvarMeasureName = MyMeasureName
            mvarAxisIndex = MyAxisIndex  
            If Not MyMembers Is Nothing AndAlso MyMembers.Count > 0 Then  
                Dim X As QueryStaticReportMember 
                For Each X In MyMembers
                    If X.TableAxisIndex = MyAxisIndex Then
                        mvarCaptions.Add(X.MemberCaption)
                        mvarUniqueNames.Add(X.MemberUniqueName)
                    End If  
                Next
            End If  

        End Sub 
        ''' <summary>
        ''' Unlike the other member constructors, this one applies no axis filter: every member is
        ''' copied and MyAxisIndex is only stored.
        ''' </summary>
        Public Sub New(ByRef MyMembers As QueryAdomdCellMembers, ByVal MyMeasureName As String, ByVal MyAxisIndex As TableAxisIndexEnum)
            MyClass.New()
            mvarMeasureName = MyMeasureName
            mvarAxisIndex = MyAxisIndex  
            If Not MyMembers Is Nothing AndAlso MyMembers.Count > 0 Then  
                Dim X As Microsoft.AnalysisServices.AdomdClient.Member 
                For Each X In MyMembers  
                    mvarCaptions.Add(X.Caption)
                    mvarUniqueNames.Add(X.UniqueName)
                Next
            End If  

        End Sub 
        Public Sub New(ByVal UNames As CPStrings, ByVal MCaptions As StringCollection, ByVal MyMeasureName As String, ByVal MyAxisIndex As TableAxisIndexEnum)
            MyClass.New()
            mvarMeasureName = MyMeasureName
            mvarAxisIndex = MyAxisIndex 
            ' Copies happen only when both inputs are non-empty. If either is Nothing or empty,
            ' both lists stay empty. The two counts are not compared, so the lists can end up with
            ' different lengths.
            If Not UNames Is Nothing AndAlso UNames.Count > 0 Then  
                If Not MCaptions Is Nothing AndAlso MCaptions.Count > 0 Then
                    Dim I As Integer 
                    For I = 0 To UNames.Count - 1  
                        ' Adds each item's ToString into this group's own lists, so the caller's
                        ' collections are not held by the group.
                        mvarUniqueNames.Add(UNames.Item(I).ToString)
                    Next  
                    For I = 0 To MCaptions.Count - 1  
                        mvarCaptions.Add(MCaptions.Item(I).ToString)
                    Next
                End If
            End If  


        End Sub 
    End Class

End Namespace
