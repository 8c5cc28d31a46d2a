''' <summary>
''' Base of the members the program computes itself (CPMember, CPLevel, time, range, periods to
''' date and parallel periods): OLAP elements whose WITH MEMBER expression it writes.
''' </summary>
Public MustInherit Class CPFunctionMember
    Inherits BaseOlapElement
End Class
