' Callback type that updates a tree node from a resource's display type and remote name.
Option Explicit On

Namespace Controls.MSOlap80.AdomdControlBase.Network
    Public Delegate Function UpdateTreeNode(ByVal Node As Object, ByVal dwDisplayType As Object, ByVal lpRemoteName As Object) As Object

End Namespace
