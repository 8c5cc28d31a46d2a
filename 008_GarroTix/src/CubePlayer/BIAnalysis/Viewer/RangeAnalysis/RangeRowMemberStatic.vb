' Wraps one QueryStaticReportMember as a member of a range row and exposes its caption and unique
' name. RangeRowStatic joins these into the row's own name and caption.
Imports SPCN = GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangeRowMemberStatic

#Region "   Class variables   "

    ''' <summary>
    ''' Wrapped member. Caption and UniqueName dereference it, so it must not be Nothing.
    ''' </summary>
    Private mvarMemberStatic As SPCN.Solutions.QueryStaticReportMember

#End Region

#Region "   Constructors   "

    Public Sub New(ByRef MyMemberStatic As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember, Optional ByVal MyCaption As String = "")

        mvarMemberStatic = MyMemberStatic

    End Sub

#End Region

#Region "   Class properties   "

    Public ReadOnly Property MemberStatic() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember
        Get
            Return mvarMemberStatic
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return MemberStatic.MemberCaption

        End Get
    End Property

    Public ReadOnly Property UniqueName() As String
        Get
            ' Read from the member on every call, so the row's key follows the member's current
            ' unique name.
            Return MemberStatic.MemberUniqueName
        End Get
    End Property

#End Region


End Class

End Namespace
