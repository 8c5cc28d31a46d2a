''' <summary>
''' Names of enumeration values as the program's files keep them.
''' </summary>
Public NotInheritable Class EnumNames

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The first declared name of an enumeration value, as the files keep it and their readers
    ''' test; the enumerations hold other names for the same values, which Mono's ToString may
    ''' return.
    ''' </summary>
    Public Shared Function DeclaredName(ByVal Value As [Enum]) As String
        For Each MyField As Reflection.FieldInfo In Value.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If MyField.GetValue(Nothing).Equals(Value) Then Return MyField.Name
        Next
        Return Value.ToString
    End Function

End Class
