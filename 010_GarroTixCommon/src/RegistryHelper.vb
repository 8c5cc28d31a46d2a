' Wraps Microsoft.Win32 registry access in static helpers that turn every caught exception into a
' False result instead of rethrowing it. The root properties expose the standard hives to pass in
' as the RegistryKey argument. Each method opens the named subkey relative to that root, acts on
' it, and closes only the key it opened, never the root. GetAllValues builds on ReadValue and
' reopens the subkey once for each value name.
Imports Microsoft.Win32

Friend Class RegistryHelper

    Public Shared ReadOnly Property HKeyLocalMachine() As RegistryKey
        Get
            Return Registry.LocalMachine
        End Get
    End Property

    Public Shared ReadOnly Property HkeyClassesRoot() As RegistryKey
        Get
            Return Registry.ClassesRoot
        End Get
    End Property

    Public Shared ReadOnly Property HKeyCurrentUser() As RegistryKey
        Get
            Return Registry.CurrentUser
        End Get
    End Property

    Public Shared ReadOnly Property HKeyUsers() As RegistryKey
        Get
            Return Registry.Users
        End Get
    End Property

    Public Shared ReadOnly Property HKeyCurrentConfig() As RegistryKey
        Get
            Return Registry.CurrentConfig
        End Get
    End Property

    Public Shared ReadOnly Property HKeyDynData() As RegistryKey
        Get
            Return Registry.DynData
        End Get
    End Property

    ''' <summary>
    ''' Opens the subkey for writing and creates it, along with any missing parent keys, when
    ''' absent; SetValue infers the registry kind from the object's type, and a Nothing value or
    ''' denied access ends in False.
    ''' </summary>
    Public Shared Function WriteValue(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByVal RegistryValueName As String, ByVal RegistryValue As Object) As Boolean
        Dim worked As Boolean = False
        Dim rs As RegistryKey = Nothing
        Try
            rs = RegistryKey.OpenSubKey(RegistrySubKey, True)
            If rs Is Nothing Then
                rs = RegistryKey.CreateSubKey(RegistrySubKey)
            End If
            rs.SetValue(RegistryValueName, RegistryValue)
            worked = True
        Catch ex As Exception

        Finally
            If Not rs Is Nothing Then rs.Close()
        End Try
        Return worked
    End Function

    ''' <summary>
    ''' Opens the subkey writable even though it only reads, so a key the process can read but not
    ''' write returns False; RegistryValue is left untouched on failure.
    ''' </summary>
    Public Shared Function ReadValue(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByVal RegistryValueName As String, ByRef RegistryValue As Object) As Boolean
        Dim worked As Boolean = False
        Dim rs As RegistryKey = Nothing
        Try
            rs = RegistryKey.OpenSubKey(RegistrySubKey, True)
            If rs Is Nothing Then
                Throw New Exception("The required registry key does not exist")
            End If
            ' GetValue yields Nothing for a missing value name without throwing, so True does not
            ' prove the value exists.
            RegistryValue = rs.GetValue(RegistryValueName)
            worked = True
        Catch ex As Exception

        Finally
            If Not rs Is Nothing Then rs.Close()
        End Try
        Return worked
    End Function

    ''' <summary>
    ''' Returns False when the subkey is missing and also when the value is absent, because
    ''' RegistryKey.DeleteValue throws for an unknown name and the Catch swallows it.
    ''' </summary>
    Public Shared Function DeleteValue(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByVal RegistryValueName As String) As Boolean
        Dim worked As Boolean = False
        Dim rs As RegistryKey = Nothing
        Try
            rs = RegistryKey.OpenSubKey(RegistrySubKey, True)
            If Not rs Is Nothing Then
                rs.DeleteValue(RegistryValueName)
                worked = True
            End If
        Catch ex As Exception

        Finally
            If Not rs Is Nothing Then rs.Close()
        End Try
        Return worked
    End Function

    Public Shared Function DeleteSubKey(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String) As Boolean
        Dim worked As Boolean = False
        Try
            ' Passing False means a missing subkey still counts as success; a subkey that has
            ' child subkeys throws and yields False.
            RegistryKey.DeleteSubKey(RegistrySubKey, False)
            worked = True
        Catch ex As Exception

        End Try
        Return worked
    End Function

    ''' <summary>
    ''' CreateSubKey opens an existing key too, so True means the key exists afterwards, not that it
    ''' was newly made.
    ''' </summary>
    Public Shared Function CreateSubKey(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String) As Boolean
        Dim worked As Boolean = False
        Try
            Dim rc As RegistryKey = RegistryKey.CreateSubKey(RegistrySubKey)
            If Not rc Is Nothing Then rc.Close()
            worked = True
        Catch ex As Exception

        End Try
        Return worked
    End Function

    ''' <summary>
    ''' Opens read-only; if the subkey is missing, ValueNames keeps whatever the caller passed in
    ''' and the result is False.
    ''' </summary>
    Public Shared Function GetAllValueNames(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByRef ValueNames() As String) As Boolean
        Dim worked As Boolean = False
        Dim rc As RegistryKey = Nothing
        Try
            rc = RegistryKey.OpenSubKey(RegistrySubKey)
            If Not rc Is Nothing Then
                ValueNames = rc.GetValueNames
                worked = True
            End If
        Catch ex As Exception

        Finally
            If Not rc Is Nothing Then rc.Close()
        End Try
        Return worked
    End Function

    Public Shared Function GetAllValues(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByRef Values As SortedList) As Boolean
        Dim worked As Boolean = False
        Dim rc As RegistryKey = Nothing
        Dim RegistryRootKey As Object = Nothing
        Dim i As Integer
        ' Values is replaced before the Try, so callers always get a new list, which is empty when
        ' the subkey is missing and partly filled if a later read fails.
        Values = New SortedList
        Try
            rc = RegistryKey.OpenSubKey(RegistrySubKey)
            If Not rc Is Nothing Then
                Dim Names() As String = rc.GetValueNames
                ' A key with no values gives bounds 0 to -1, so the loop is skipped and the method
                ' returns True with an empty list.
                For i = Names.GetLowerBound(0) To Names.GetUpperBound(0)
                    ' ReadValue opens the key writable, so this step fails without write access
                    ' even though the outer open only reads.
                    If Not ReadValue(RegistryKey, RegistrySubKey, Names(i), RegistryRootKey) Then
                        Throw New Exception("A registry value could not be read")
                    End If
                    Values.Add(Names(i), RegistryRootKey)
                Next
                worked = True
            End If
        Catch ex As Exception

        Finally
            If Not rc Is Nothing Then rc.Close()
        End Try
        Return worked
    End Function

    Public Shared Function GetAllSubKeys(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByRef SubKeys() As String) As Boolean
        Dim worked As Boolean = False
        Dim rc As RegistryKey = Nothing
        Try
            rc = RegistryKey.OpenSubKey(RegistrySubKey)
            If Not rc Is Nothing Then
                SubKeys = rc.GetSubKeyNames
                worked = True
            End If
        Catch ex As Exception

        Finally
            If Not rc Is Nothing Then rc.Close()
        End Try
        Return worked
    End Function

    ''' <summary>
    ''' Here the Boolean means found: it is True only when a direct child of RegistrySubKey matches
    ''' SubKeyName, and a missing parent or an error gives False.
    ''' </summary>
    Public Shared Function SubKeyExists(ByVal RegistryKey As RegistryKey, ByVal RegistrySubKey As String, ByVal SubKeyName As String) As Boolean
        Dim worked As Boolean = False
        Dim rc As RegistryKey = Nothing
        Try
            Dim i As Integer
            rc = RegistryKey.OpenSubKey(RegistrySubKey)
            If Not rc Is Nothing Then
                Dim SubKeys() As String = rc.GetSubKeyNames
                For i = SubKeys.GetLowerBound(0) To SubKeys.GetUpperBound(0)
                    ' Ordinal case-insensitive match, so for RegistrySubKey "Software" a
                    ' SubKeyName of "microsoft" matches a child named "Microsoft".
                    If String.Equals(SubKeys(i), SubKeyName, StringComparison.OrdinalIgnoreCase) Then
                        worked = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            If Not rc Is Nothing Then rc.Close()
        End Try
        Return worked
    End Function

End Class
