' Wraps one ADOMD client dimension member that identifies a range row, passing its caption and
' unique name straight through; RangeRow joins these to form the row's key and caption.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeRowMember

        Private mvarMember As Microsoft.AnalysisServices.AdomdClient.Member

        Public Sub New(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional ByVal MyCaption As String = "")
            Me.mvarMember = MyMember
        End Sub

        Public ReadOnly Property Member() As Microsoft.AnalysisServices.AdomdClient.Member
            Get
                Return Me.mvarMember
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return Me.Member.Caption
            End Get
        End Property

        Public ReadOnly Property UniqueName() As String
            Get
                Return Me.Member.UniqueName
            End Get
        End Property

    End Class
End Namespace
