''' <summary>
''' A view that runs a drill or filter of a query's history by its InternalDrillTypeEnum.
''' </summary>
Public Interface IQueryInternalDrill

    Sub ExecuteInternalQuery(ByVal MyInternalDrillType As InternalDrillTypeEnum, ByVal sender As Object, ByVal e As System.EventArgs)

End Interface
