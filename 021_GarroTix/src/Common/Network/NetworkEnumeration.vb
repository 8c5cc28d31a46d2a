' Wraps the Win32 WNet resource enumeration. The enums hold the numbers passed to and read from
' mpr.dll. NetResource holds a NETRESOURCE-shaped structure. Each GetEnumerator call runs a fresh
' enumeration under the parent resource and reads batches into one unmanaged buffer until the
' native call stops succeeding. It collects matching entries as structures and raises
' ResourceFound with a NetResource wrapper for each one. Nothing is cached between calls, so every
' loop over the object queries the network again.
Imports System.Runtime.InteropServices

Namespace Common.Network
    ' The Win32 WNet values of the NETRESOURCE fields.
    Public Enum ResourceScopeEnum
        ''' <summary>
        ''' The later members count up by one from 1, giving 2 and 3, so they match the Win32 scope
        ''' values.
        ''' </summary>
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET
        RESOURCE_REMEMBERED
    End Enum

    Public Enum ResourceTypeEnum
        RESOURCETYPE_ANY = 0
        RESOURCETYPE_DISK = 1
        RESOURCETYPE_PRINT = 2
    End Enum

    Public Enum ResourceUsageEnum
        RESOURCEUSAGE_CONNECTABLE = 1
        RESOURCEUSAGE_CONTAINER = 2
    End Enum

    ''' <summary>
    ''' GetEnumerator compares these numbers directly with each entry's DisplayType to decide what
    ''' to keep.
    ''' </summary>
    Public Enum ResourceDisplayTypeEnum
        RESOURCEDISPLAYTYPE_GENERIC = 0
        RESOURCEDISPLAYTYPE_DOMAIN = 1
        RESOURCEDISPLAYTYPE_SERVER = 2
        RESOURCEDISPLAYTYPE_SHARE = 3
    End Enum

    ''' <summary>
    ''' One network resource (domain, server, share or printer) as the WNet functions report it.
    ''' </summary>
    Public Class NetResource
        ''' <summary>
        ''' The field order and sequential layout must match the native structure byte for byte,
        ''' because WNetOpenEnum and PtrToStructure map it by position. The enum fields marshal as
        ''' 4-byte integers.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
        Public Structure NetResourceStructure
            Public Scope As ResourceScopeEnum
            Public ResourceType As ResourceTypeEnum
            Public DisplayType As ResourceDisplayTypeEnum
            Public Usage As ResourceUsageEnum
            Public LocalName As String
            Public RemoteName As String
            Public Comment As String
            Public Provider As String

            Public Function ToObject() As NetResource
                Return New NetResource(Me)
            End Function
        End Structure

        ''' <summary>
        ''' Held by value, so ToStructure hands back a copy and changes to that copy do not reach
        ''' this object.
        ''' </summary>
        Private mvarStructure As NetResourceStructure

        Public Sub New(ByVal Resource As NetResourceStructure)
            mvarStructure = Resource
        End Sub

        Public Function ToStructure() As NetResourceStructure
            Return mvarStructure
        End Function
    End Class

    ''' <summary>
    ''' Enumerates the resources inside a container resource with the WNet functions of mpr.dll,
    ''' keeping those of the requested display type. Each pass raises ResourceFound for every
    ''' resource kept.
    ''' </summary>
    Public Class NetworkEnumeration
        Implements IEnumerable

        Private Const NO_ERROR As Integer = 0
        ''' <summary>
        ''' One buffer of this size is reused for every batch that WNetEnumResource returns.
        ''' </summary>
        Private Const BUFFER_SIZE As Integer = 16384

        <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
        Private Shared Function WNetOpenEnum(ByVal dwScope As ResourceScopeEnum, ByVal dwType As ResourceTypeEnum, ByVal dwUsage As ResourceUsageEnum,
                                             ByRef lpNetResource As NetResource.NetResourceStructure, ByRef lphEnum As IntPtr) As Integer
        End Function

        <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
        Private Shared Function WNetEnumResource(ByVal hEnum As IntPtr, ByRef lpcCount As Integer, ByVal lpBuffer As IntPtr, ByRef lpBufferSize As Integer) As Integer
        End Function

        <DllImport("mpr.dll")>
        Private Shared Function WNetCloseEnum(ByVal hEnum As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Raised synchronously from inside GetEnumerator for each kept entry, before the
        ''' enumerator is returned to the caller.
        ''' </summary>
        Public Event ResourceFound(ByVal Resource As NetResource)

        Private mvarParent As NetResource
        Private mvarScope As ResourceScopeEnum
        Private mvarResourceType As ResourceTypeEnum
        Private mvarUsage As ResourceUsageEnum
        Private mvarDisplayType As ResourceDisplayTypeEnum

        Public Sub New(ByVal Parent As NetResource, ByVal Scope As ResourceScopeEnum, ByVal ResourceType As ResourceTypeEnum,
                       ByVal Usage As ResourceUsageEnum, ByVal DisplayType As ResourceDisplayTypeEnum)
            mvarParent = Parent
            mvarScope = Scope
            mvarResourceType = ResourceType
            mvarUsage = Usage
            mvarDisplayType = DisplayType
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim found As New ArrayList
            Dim handle As IntPtr
            ' A local copy of the parent is passed by reference to the native call. A parent of
            ' Nothing throws here, before anything is opened.
            Dim parent As NetResource.NetResourceStructure = mvarParent.ToStructure
            ' Usage 0 asks for every resource under the parent; the display type filters them.
            If WNetOpenEnum(mvarScope, mvarResourceType, 0, parent, handle) <> NO_ERROR Then Return found.GetEnumerator

            ' The Try starts right after the allocation, so the buffer is freed and the handle is
            ' closed even when a ResourceFound handler throws.
            Dim buffer As IntPtr = Marshal.AllocHGlobal(BUFFER_SIZE)
            Try
                Do
                    ' A count of -1 asks for as many entries as fit. Size is reset on every pass
                    ' because the native call may write a different value back into it.
                    Dim count As Integer = -1
                    Dim size As Integer = BUFFER_SIZE
                    ' Any non-zero result ends the loop, the normal end of the list included, so
                    ' an error partway through just returns what was found so far.
                    If WNetEnumResource(handle, count, buffer, size) <> NO_ERROR Then Exit Do
                    ' The entries lie one after another from the start of the buffer. Their
                    ' strings are copied out by PtrToStructure before the next batch overwrites
                    ' the buffer.
                    Dim entry As IntPtr = buffer
                    For index As Integer = 1 To count
                        Dim resource As NetResource.NetResourceStructure = CType(Marshal.PtrToStructure(entry, GetType(NetResource.NetResourceStructure)), NetResource.NetResourceStructure)
                        ' Only exact matches are kept. For example, with
                        ' RESOURCEDISPLAYTYPE_SERVER (2), a domain entry (1) is skipped.
                        If resource.DisplayType = mvarDisplayType Then
                            found.Add(resource)
                            RaiseEvent ResourceFound(resource.ToObject)
                        End If
                        ' The pointer moves forward for every entry, kept or skipped, so each read
                        ' stays aligned on an entry boundary.
                        entry = IntPtr.Add(entry, Marshal.SizeOf(GetType(NetResource.NetResourceStructure)))
                    Next
                Loop
            Finally
                Marshal.FreeHGlobal(buffer)
                ' Reached only after a successful open, because a failed open returns before the
                ' buffer is allocated.
                WNetCloseEnum(handle)
            End Try
            ' The enumerator yields boxed NetResourceStructure values, not NetResource objects.
            Return found.GetEnumerator
        End Function
    End Class
End Namespace
