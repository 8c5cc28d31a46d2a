' Wraps a network server resource and lazily lists the disk shares and printers it offers,
' wrapping each result as a Share or Printer object. Server builds a NetworkEnumeration over its
' own NetResource with filters for connectable shares of the wanted type, converts each enumerated
' structure back to a NetResource, and caches the resulting list behind a flag. Share and Printer
' only read names and comments from the NetResource they are given. ResourceFound events from the
' server's current enumeration are re-raised to the server's own listeners.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Common.Network
	Public Class Server
		#Region " Private Members "
		''' <summary>
		''' Shared by Shares and Printers; because it is WithEvents, assigning a new enumeration
		''' moves the ResourceFound handler to it, so only the most recent enumeration's events are
		''' forwarded.
		''' </summary>
		Private WithEvents mvarNetworkEnumeration As NetworkEnumeration
		Private mvarNetworkResource As NetResource
		Private mvarShares As ArrayList
		Private mvarPrinters As ArrayList
		''' <summary>
		''' These flags are set only after an enumeration loop finishes, so a failed enumeration
		''' leaves them False and the next property read starts over.
		''' </summary>
		Private mvarIsShareEnumerated As Boolean
		Private mvarIsPrinterEnumerated As Boolean
		#End Region

		#Region " Contructors "
		Friend Sub New(ByVal NetworkResource As NetResource)
			'Save the NetResourceStruture
			mvarNetworkResource = NetworkResource

			mvarShares = New ArrayList
			mvarPrinters = New ArrayList
		End Sub
		#End Region

		#Region " Public Members "
		Public ReadOnly Property NetworkName() As String
			Get
				Return mvarNetworkResource.ToStructure.RemoteName
			End Get
		End Property

		Public ReadOnly Property DisplayName() As String
			Get
				' Strips the UNC prefix, for example "\\HOST" becomes "HOST"; a name without the
				' leading pair of backslashes is returned unchanged.
				If Left(mvarNetworkResource.ToStructure.RemoteName, 2) = "\\" Then
					Return Mid(mvarNetworkResource.ToStructure.RemoteName, 3)
				Else
					Return mvarNetworkResource.ToStructure.RemoteName
				End If
			End Get
		End Property

		Public ReadOnly Property Description() As String
			Get
				Return mvarNetworkResource.ToStructure.Comment
			End Get
		End Property

		''' <summary>
		''' The first read enumerates the server's disk shares and later reads return that same list
		''' without asking the network again, so shares added or removed afterwards are not seen.
		''' </summary>
		Public ReadOnly Property Shares() As ArrayList
			Get
				'Do not bother upading on every call. Update only the first time
				If mvarIsShareEnumerated = True Then
					Return mvarShares
				End If

				'Set the properties to search for share
				Dim Scope As ResourceScopeEnum = ResourceScopeEnum.RESOURCE_GLOBALNET
				Dim ResourceType As ResourceTypeEnum = ResourceTypeEnum.RESOURCETYPE_DISK
				Dim Usage As ResourceUsageEnum = ResourceUsageEnum.RESOURCEUSAGE_CONNECTABLE
				Dim DisplayType As ResourceDisplayTypeEnum = ResourceDisplayTypeEnum.RESOURCEDISPLAYTYPE_SHARE

				'Reinitialize the shared collection, which will be populated by the members of the NETRESOURCE class
				mvarShares = New ArrayList

				'Enumerate the shares from the server
				mvarNetworkEnumeration = New NetworkEnumeration(mvarNetworkResource, Scope, ResourceType, Usage, DisplayType)

				'Add each share found to the collection
				For Each NetworkResource As NetResource.NetResourceStructure In mvarNetworkEnumeration
					' Each enumerated structure is turned back into a NetResource object so that
					' Share can read it through ToStructure like the other wrappers do.
					Dim NetworkShare As New Share(NetworkResource.ToObject)
					mvarShares.Add(NetworkShare)
				Next

				mvarIsShareEnumerated = True
				Return mvarShares
			End Get
		End Property

		''' <summary>
		''' Same caching scheme as Shares but filtered to print resources, with its own flag and
		''' list, so shares and printers are enumerated and cached independently.
		''' </summary>
		Public ReadOnly Property Printers() As ArrayList
			Get
				'Do not bother upading on every call. Update only the first time
				If mvarIsPrinterEnumerated = True Then
					Return mvarPrinters
				End If

				'Set the properties to search for printer
				Dim Scope As ResourceScopeEnum = ResourceScopeEnum.RESOURCE_GLOBALNET
				Dim ResourceType As ResourceTypeEnum = ResourceTypeEnum.RESOURCETYPE_PRINT
				Dim Usage As ResourceUsageEnum = ResourceUsageEnum.RESOURCEUSAGE_CONNECTABLE
				Dim DisplayType As ResourceDisplayTypeEnum = ResourceDisplayTypeEnum.RESOURCEDISPLAYTYPE_SHARE

				'Reinitialize the shared collection, which will be populated by the members of the NETRESOURCE class
				mvarPrinters = New ArrayList

				'Enumerate the printers from the server
				mvarNetworkEnumeration = New NetworkEnumeration(mvarNetworkResource, Scope, ResourceType, Usage, DisplayType)

				'Add each printer found to the collection
				For Each NetworkResource As NetResource.NetResourceStructure In mvarNetworkEnumeration
					Dim NetworkPrinter As New Printer(NetworkResource.ToObject)
					mvarPrinters.Add(NetworkPrinter)
				Next

				mvarIsPrinterEnumerated = True
				Return mvarPrinters
			End Get
		End Property
		#End Region

		#Region " Private Members "
		''' <summary>
		''' Relays ResourceFound from the enumeration held in mvarNetworkEnumeration to whoever
		''' listens on this Server.
		''' </summary>
		Private Sub mvarNetworkEnumeration_ResourceFound(ByVal Resource As NetResource) Handles mvarNetworkEnumeration.ResourceFound
			RaiseEvent ResourceFound(Resource)
		End Sub
		#End Region


		#Region " Friend Events "
		Friend Event ResourceFound(ByVal Resource As NetResource)
		#End Region

	End Class

	''' <summary>
	''' Read-only view over one enumerated share; its names and comment are read from the stored
	''' NetResource on every property access.
	''' </summary>
	Public Class Share
		#Region " Private Members "
		Private mvarNetworkResource As NetResource
		#End Region


		#Region " Contructors "
		Friend Sub New(ByVal NetworkResource As NetResource)
			'Save the NetResourceStruture
			mvarNetworkResource = NetworkResource
		End Sub
		#End Region


		#Region " Public Members "
		Public ReadOnly Property NetworkName() As String
			Get
				Return mvarNetworkResource.ToStructure.RemoteName
			End Get
		End Property

		Public ReadOnly Property DisplayName() As String
			Get
				' LastIndexOf is zero-based while Mid is one-based, hence the +2. For
				' "\\HOST\DOCS" the last separator is at index 6, and Mid from position 8 gives
				' "DOCS". A position of 0 or -1 (no separator) returns the whole name.
				Dim DirectoryPosition As Int32 = mvarNetworkResource.ToStructure.RemoteName.LastIndexOf(Path.DirectorySeparatorChar)
				If DirectoryPosition > 0 Then
					Return Mid(mvarNetworkResource.ToStructure.RemoteName, DirectoryPosition + 2)
				Else
					Return mvarNetworkResource.ToStructure.RemoteName
				End If
			End Get
		End Property

		Public ReadOnly Property Description() As String
			Get
				Return mvarNetworkResource.ToStructure.Comment
			End Get
		End Property

		#End Region

		#Region " Internals Events "
		Friend Event ResourceFound(ByVal Resource As NetResource)
		#End Region

	End Class

	''' <summary>
	''' Read-only view over one enumerated printer, using the same last-segment rule as Share for
	''' its display name.
	''' </summary>
	Public Class Printer

		#Region " Private Members "
		Private mvarNetworkResource As NetResource
		#End Region

		#Region " Contructors "
		Friend Sub New(ByVal NetworkResource As NetResource)
			'Save the NetResourceStruture
			mvarNetworkResource = NetworkResource
		End Sub
		#End Region


		#Region " Public Members "
		Public ReadOnly Property NetworkName() As String
			Get
				Return mvarNetworkResource.ToStructure.RemoteName
			End Get
		End Property

		Public ReadOnly Property DisplayName() As String
			Get
				Dim DirectoryPosition As Int32 = mvarNetworkResource.ToStructure.RemoteName.LastIndexOf(Path.DirectorySeparatorChar)
				If DirectoryPosition > 0 Then
					Return Mid(mvarNetworkResource.ToStructure.RemoteName, DirectoryPosition + 2)
				Else
					Return mvarNetworkResource.ToStructure.RemoteName
				End If
			End Get
		End Property

		Public ReadOnly Property Description() As String
			Get
				Return mvarNetworkResource.ToStructure.Comment
			End Get
		End Property
		#End Region

	End Class
End Namespace
