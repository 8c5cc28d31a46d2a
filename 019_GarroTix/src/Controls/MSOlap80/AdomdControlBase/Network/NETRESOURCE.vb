' Defines the constants and the NETRESOURCE structure that describe a network resource for Win32
' interop. The field order matches the native NETRESOURCE structure, so it can be marshaled
' sequentially.
Imports System.Runtime.InteropServices

Namespace Controls.MSOlap80.AdomdControlBase.Network

    Public Enum ResourceScopes
        ''' <summary>
        ''' Only the first value is set; the rest count on from it, so RESOURCE_CONTEXT is 5.
        ''' </summary>
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET
        RESOURCE_REMEMBERED
        RESOURCE_RECENT
        RESOURCE_CONTEXT
    End Enum

    Public Enum ResourceTypes
        RESOURCETYPE_UNKNOWN = &HFFFF
        RESOURCETYPE_ANY = 0
        RESOURCETYPE_DISK = &H1
        RESOURCETYPE_PRINT = &H2
        RESOURCETYPE_RESERVED = &H8
    End Enum

    Public Enum ResourceUsages
        RESOURCEUSAGE_CONNECTABLE = &H1
        RESOURCEUSAGE_CONTAINER = &H2
        RESOURCEUSAGE_NOLOCALDEVICE = &H4
        RESOURCEUSAGE_SIBLING = &H8
        RESOURCEUSAGE_ATTACHED = &H10
        ''' <summary>
        ''' Combines 1, 2 and &amp;H10 into &amp;H13 (19); NOLOCALDEVICE and SIBLING are left out.
        ''' </summary>
        RESOURCEUSAGE_ALL = (RESOURCEUSAGE_CONNECTABLE Or RESOURCEUSAGE_CONTAINER Or RESOURCEUSAGE_ATTACHED)
        ''' <summary>
        ''' In an Integer enum this hex literal is the sign bit, so its value is -2147483648.
        ''' </summary>
        RESOURCEUSAGE_RESERVED = &H80000000
    End Enum

    ''' <summary>
    ''' How the network browser shows a resource (the dwDisplayType of NETRESOURCE).
    ''' </summary>
    Public Enum ResourceDisplayTypes
        RESOURCEDISPLAYTYPE_GENERIC = 0
        RESOURCEDISPLAYTYPE_DOMAIN = 1
        RESOURCEDISPLAYTYPE_SERVER = 2
        RESOURCEDISPLAYTYPE_SHARE = 3
        RESOURCEDISPLAYTYPE_FILE = 4
        RESOURCEDISPLAYTYPE_GROUP = 5
        RESOURCEDISPLAYTYPE_NETWORK = 6
        RESOURCEDISPLAYTYPE_ROOT = 7
    End Enum
    Public Enum ResoureIcons
        icoRoot
        icoNetwork
        icoDomain
        icoComputer
    End Enum

    ''' <summary>
    ''' Dim fields in a Structure are Public, and a VB structure lays out its fields sequentially by
    ''' default. LPTStr marshals each string as a pointer to a null-terminated string in the
    ''' platform's default character set.
    ''' </summary>
    Public Structure NETRESOURCE
        Dim dwScope As ResourceScopes
        Dim dwType As ResourceTypes
        Dim dwDisplayType As ResourceDisplayTypes
        Dim dwUsage As ResourceUsages
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Dim lpProvider As String
    End Structure
End Namespace
