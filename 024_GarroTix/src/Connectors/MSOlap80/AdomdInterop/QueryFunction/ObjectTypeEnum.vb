' These values are stored in mvarObjectType by the constructors of the query function objects, to
' mark what kind of object each one is.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction


Public Enum ObjectTypeEnum
    BaseObject
    BaseCollection
    QueryFunctionGroups
    QueryFunctionGroup
    QueryFunctions
    QueryFunction
End Enum

End Namespace
