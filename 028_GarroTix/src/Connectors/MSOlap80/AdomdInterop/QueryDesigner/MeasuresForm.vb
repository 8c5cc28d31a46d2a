' Backs a measures dialog: a tree of measure names and a plain Measures property holding the
' collection it works on.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Namespace Connectors.MSOlap80.AdomdInterop.QueryDesigner
    Friend Class MeasuresForm

#Region "Members"

#Region "Private Members"
#End Region

#Region "PublicMembers"

#Region "Measures"
        Private _Measures As Measures
        Public Property Measures() As Measures
            Get
                Return _Measures
            End Get
            Set(ByVal Value As Measures)
                _Measures = Value
            End Set
        End Property
#End Region

#End Region

#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Needs InitializeComponent to run first, because that creates the tree; check boxes
            ' allow several picks, the selection stays visible without focus, and nodes sort by
            ' text.
            Me.MeasuresNamesTree.CheckBoxes = True
            Me.MeasuresNamesTree.HideSelection = False
            Me.MeasuresNamesTree.Sorted = True


        End Sub
#End Region

    End Class
End Namespace
