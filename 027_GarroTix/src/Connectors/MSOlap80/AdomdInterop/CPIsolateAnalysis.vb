Imports System.Globalization

Namespace Connectors.MSOlap80.AdomdInterop.Server

    ''' <summary>
    ''' One condition of an isolate analysis: the value of a measure at a member, compared with a
    ''' number. Its connector joins it with the condition after it, so the last one of a group is
    ''' left Missing.
    ''' </summary>
    Public Class CPIsolateAnalysisMember

        ''' <summary>
        ''' How a condition joins the next one. The dialogs spell the same connectors two ways.
        ''' </summary>
        Public Enum ExpressionConnectorEnum
            Missing = 0
            [And] = 1
            AndNot = 2
            [Or] = 3
            OrNot = 4
            BLANK = Missing
            AND_ = [And]
            cpIsolateMemberAND = [And]
            AND_NOT = AndNot
            OR_ = [Or]
            OR_NOT = OrNot
        End Enum

        ''' <summary>
        ''' How the measure value is compared with Value. The dialogs spell the same operators
        ''' several ways.
        ''' </summary>
        Public Enum ExpressionOperatorEnum
            Equal = 0
            NotEqual = 1
            Less = 2
            LessEqual = 3
            Greater = 4
            GreaterEqual = 5
            NOT_EQUAL = NotEqual
            Diffrent = NotEqual
            LESS_THAN = Less
            SmallerThan = Less
            LESS_EQUAL = LessEqual
            SmallerOrEqualThan = LessEqual
            GREATER_THAN = Greater
            GreaterThan = Greater
            GREATER_EQUAL = GreaterEqual
            GreaterOrEqualThan = GreaterEqual
        End Enum

        Private mvarUniqueName As String
        Private mvarCaption As String
        Private mvarMeasureUniqueName As String

        Public Sub New(ByVal MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyMeasureUniqueName As String)
            Me.New(MyMember.UniqueName, MyMember.Caption, MyMeasureUniqueName)
        End Sub

        Public Sub New(ByVal MyUniqueName As String, ByVal MyCaption As String, ByVal MyMeasureUniqueName As String)
            mvarUniqueName = MyUniqueName
            mvarCaption = MyCaption
            mvarMeasureUniqueName = MyMeasureUniqueName
            ExpressionConnector = ExpressionConnectorEnum.Missing
            ExpressionOperator = ExpressionOperatorEnum.GreaterEqual
        End Sub

        Public Property ExpressionConnector As ExpressionConnectorEnum
        Public Property ExpressionOperator As ExpressionOperatorEnum
        Public Property Value As Double

        Public ReadOnly Property UniqueName() As String
            Get
                Return mvarUniqueName
            End Get
        End Property

        Public ReadOnly Property MeasureUniqueName() As String
            Get
                Return mvarMeasureUniqueName
            End Get
        End Property

        ''' <summary>
        ''' The text of the tree node: caption, operator and value, then the connector to the
        ''' next condition when there is one.
        ''' </summary>
        Public ReadOnly Property FriendlyName() As String
            Get
                Dim text As String = mvarCaption & " " & OperatorText(ExpressionOperator) & " " & Value.ToString(CultureInfo.CurrentCulture)
                If ExpressionConnector <> ExpressionConnectorEnum.Missing Then text &= " " & ConnectorText(ExpressionConnector)
                Return text
            End Get
        End Property

        ''' <summary>
        ''' The MDX condition: the measure at the member compared with the value.
        ''' </summary>
        Public ReadOnly Property MemberExpression() As String
            Get
                Return "(" & mvarUniqueName & "," & mvarMeasureUniqueName & ") " & OperatorText(ExpressionOperator) & " " & Value.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property

        Public Function Clone() As CPIsolateAnalysisMember
            Return CType(Me.MemberwiseClone(), CPIsolateAnalysisMember)
        End Function

        Public Shared Function OperatorText(ByVal MyOperator As ExpressionOperatorEnum) As String
            Select Case MyOperator
                Case ExpressionOperatorEnum.NotEqual : Return "<>"
                Case ExpressionOperatorEnum.Less : Return "<"
                Case ExpressionOperatorEnum.LessEqual : Return "<="
                Case ExpressionOperatorEnum.Greater : Return ">"
                Case ExpressionOperatorEnum.GreaterEqual : Return ">="
                Case Else : Return "="
            End Select
        End Function

        Public Shared Function ConnectorText(ByVal MyConnector As ExpressionConnectorEnum) As String
            Select Case MyConnector
                Case ExpressionConnectorEnum.And : Return "AND"
                Case ExpressionConnectorEnum.AndNot : Return "AND NOT"
                Case ExpressionConnectorEnum.Or : Return "OR"
                Case ExpressionConnectorEnum.OrNot : Return "OR NOT"
                Case Else : Return ""
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The conditions of a group, in order.
    ''' </summary>
    Public Class CPIsolateAnalysisMembers
        Inherits List(Of CPIsolateAnalysisMember)

        ''' <summary>
        ''' With MyUnique set, a condition on a member already in the list replaces it.
        ''' </summary>
        Public Overloads Sub Add(ByVal MyMember As CPIsolateAnalysisMember, Optional ByVal MyUnique As Boolean = False)
            If MyUnique Then
                Dim index As Integer = Me.FindIndex(Function(m) m.UniqueName = MyMember.UniqueName AndAlso m.MeasureUniqueName = MyMember.MeasureUniqueName)
                If index >= 0 Then
                    Me(index) = MyMember
                    Return
                End If
            End If
            MyBase.Add(MyMember)
        End Sub
    End Class

    ''' <summary>
    ''' A group of conditions, or of further groups, joined to the next group by its connector.
    ''' </summary>
    Public Class CPIsolateAnalysisGroup
        Public Property ExpressionConnector As CPIsolateAnalysisMember.ExpressionConnectorEnum = CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing
        Public ReadOnly Property Members As New CPIsolateAnalysisMembers
        Public ReadOnly Property Groups As New CPIsolateAnalysisGroups

        ''' <summary>
        ''' The conditions of the group joined by their connectors, with "|" after each
        ''' connector as in the rest of the built MDX.
        ''' </summary>
        Public ReadOnly Property MemberExpression() As String
            Get
                Dim mdx As String = ""
                For Each member As CPIsolateAnalysisMember In Members
                    mdx &= member.MemberExpression
                    If member.ExpressionConnector <> CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing Then
                        mdx &= " " & CPIsolateAnalysisMember.ConnectorText(member.ExpressionConnector) & " |"
                    End If
                Next
                Return mdx
            End Get
        End Property
    End Class

    Public Class CPIsolateAnalysisGroups
        Inherits List(Of CPIsolateAnalysisGroup)
    End Class

    ''' <summary>
    ''' The root of an isolate analysis: its groups, and every condition chosen for it.
    ''' </summary>
    Public Class CPIsolateAnalysis
        Public ReadOnly Property Groups As New CPIsolateAnalysisGroups
        Public ReadOnly Property Members As New CPIsolateAnalysisMembers
    End Class

End Namespace
