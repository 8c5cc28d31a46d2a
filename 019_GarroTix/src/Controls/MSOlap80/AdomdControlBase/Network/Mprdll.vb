' Declares the Win32 mpr.dll network-resource enumeration calls. The usual order is WNetOpenEnum
' to get a handle, then repeated WNetEnumResource calls on it, then WNetCloseEnum. Each call
' returns a Win32 status code.
Imports System
Imports System.Runtime.InteropServices

Namespace Controls.MSOlap80.AdomdControlBase.Network
    Public Class Mprdll

        ''' <summary>
        ''' Auto picks the ANSI or Unicode entry point for the platform.
        ''' </summary>
        Public Declare Auto Function WNetOpenEnum Lib "mpr.dll" _
        (ByVal dwScope As ResourceScopes, _
        ByVal dwType As ResourceTypes, _
        ByVal dwUsage As ResourceUsages, _
        <MarshalAs(UnmanagedType.AsAny)> ByVal lpNetResource As Object, _
        ByRef lphEnum As IntPtr) As Integer


        Public Declare Auto Function WNetEnumResource Lib "mpr.dll" _
        (ByVal hEnum As IntPtr, _
        ByRef lpcCount As Integer, _
        ByVal lpBuffer As IntPtr, _
        ByRef lpBufferSize As Integer) As Integer

        Public Declare Auto Function WNetCloseEnum Lib "mpr.dll" _
        (ByVal hEnum As IntPtr) As Integer
    End Class
End Namespace
