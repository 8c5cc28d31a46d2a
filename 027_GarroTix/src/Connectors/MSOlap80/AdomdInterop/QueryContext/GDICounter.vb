Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' Used to monitor for GDI leaks.  Instantiate this in a function you suspect is leaking and
    ''' when the object goes out of scope it will check to see if any additional GDI handles have
    ''' been allocated and not deallocated.  The debug.fail stack traces will provide valuable 
    ''' insight.
    ''' </summary>
    Public Class GDICounter
        Implements IDisposable
        Private GR_GDIOBJECTS As Integer = 0
        Private GR_USEROBJECTS As Integer = 1
        Private intialHandleCount As Integer = 0
        <DllImport("User32", EntryPoint:="GetGuiResources", ExactSpelling:=True, CharSet:=CharSet.Auto)> Public Shared Function GetGuiResources(ByVal hProcess As IntPtr, ByVal uiFlags As Integer) As Integer
        End Function
        Public Sub New()
            ' The baseline is taken here, so any GDI handle created by this thread or any other
            ' before Dispose counts as growth.
            Me.intialHandleCount = Me.GetGDIObjects
        End Sub
        Public ReadOnly Property GDICount() As Integer
            Get
                ' Returns the baseline count taken at construction, not the current count.
                Return Me.intialHandleCount
            End Get
        End Property
        Public ReadOnly Property RegistryGDICount() As Integer
            Get
                Try
                    ' If the value is missing, this returns 1500 without writing anything under
                    ' LocalMachine. Any failure, including a failed conversion by CInt, falls back
                    ' to 10000.
                    Dim lValue As Object = Me.ReadRegistryValue(RegistryHive.LocalMachine, "Software\Microsoft\Windows NT\CurrentVersion\Windows", "GDIProcessHandleQuota", 1500)
                    If Not lValue Is Nothing Then
                        Return CInt(lValue)
                    End If
                    Return 10000
                Catch ex As Exception

                End Try
                Return 10000
            End Get
        End Property
        ''' <summary>
        ''' Use the Windows API to read the number of GDI handles currently contained by this process
        ''' </summary>
        Private Function GetGDIObjects() As Integer
            Dim lHandle As IntPtr = Diagnostics.Process.GetCurrentProcess.Handle
            If lHandle.Equals(IntPtr.Zero) = False Then
                ' Flag 0 asks GetGuiResources for GDI objects rather than USER objects. Where
                ' User32 does not hold it (Mono on Linux) no count is known: 0.
                Try
                    Return GetGuiResources(lHandle, Me.GR_GDIOBJECTS)
                Catch ex As EntryPointNotFoundException
                    Return 0
                End Try
            Else
                Return 0
            End If

        End Function
        Private Function ReadRegistryValue(ByVal HiveKey As RegistryHive, ByVal KeyName As String, ByVal ItemName As String, ByVal DefaultValue As Object) As Object
            Dim lKey As RegistryKey = Nothing
            Dim lValue As Object = Nothing
            Select Case HiveKey
                ' These hives open no key.
                Case RegistryHive.ClassesRoot, RegistryHive.CurrentConfig, RegistryHive.DynData, RegistryHive.PerformanceData, RegistryHive.Users
                Case RegistryHive.CurrentUser
                    lKey = Registry.CurrentUser.CreateSubKey(KeyName)
                Case RegistryHive.LocalMachine
                    lKey = Registry.LocalMachine.CreateSubKey(KeyName)
            End Select
            If Not lKey Is Nothing Then
                lValue = lKey.GetValue(ItemName)
            End If
            If lValue Is Nothing Then
                ' A missing value yields the default, which is not stored.
                lKey.Close()
                Return DefaultValue
            End If
            Dim lReceived As Object = lKey.GetValue(ItemName, DefaultValue)
            lKey.Close()
            Return lReceived
        End Function

#Region " IDisposable Support "
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Dim lFinishedHandleCount As Integer = Me.GetGDIObjects()
            If intialHandleCount <> lFinishedHandleCount Then
                Dim lGrowth As Integer = lFinishedHandleCount - Me.intialHandleCount
                If lGrowth > 0 Then
                    ' Only growth is reported, so a drop in the handle count between construction
                    ' and disposal raises nothing.
                    Debug.Fail("Handle count changed by: " & lGrowth.ToString & New System.Diagnostics.StackTrace().ToString)
                End If
            End If
        End Sub
#End Region
    End Class
End Namespace
