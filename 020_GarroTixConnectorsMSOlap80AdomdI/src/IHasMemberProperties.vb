Namespace Global.GarroTix.Utility.Objects

    ''' <summary>
    ''' An element (a level or a member) that may carry member properties.
    ''' </summary>
    Public Interface IHasMemberProperties
        ReadOnly Property HasMemberProperties() As Boolean
    End Interface

End Namespace
