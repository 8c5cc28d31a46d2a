Imports System
Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Common.Network
	''' <summary>
	''' Wraps one workgroup or domain. Its servers are enumerated only on the first read of Servers.
	''' </summary>
	Public Class [Group]
		#Region " Private Members "
		Private WithEvents mvarNetworkEnumeration As NetworkEnumeration
		Private mvarNetworkResource As NetResource
		Private mvarServers As ArrayList
		Private mvarIsServerEnumerated As Boolean
		#End Region


		#Region " Contructors "
		Friend Sub New(ByVal NetworkResource As NetResource)
			'Save the NetResourceStruture
			mvarNetworkResource = NetworkResource

			mvarServers = New ArrayList
		End Sub
		#End Region

		#Region " Properties "
		Public ReadOnly Property NetworkName() As String
			Get
				Return mvarNetworkResource.ToStructure.RemoteName
			End Get
		End Property

		Public ReadOnly Property DisplayName() As String
			Get
				' Mid is 1-based, so starting at 3 drops the two leading backslashes: "\\SRV1"
				' gives "SRV1". Names without them are returned unchanged.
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

		Public ReadOnly Property Servers() As ArrayList
			Get
				'Do not bother upading on every call. Update only the first time
				If mvarIsServerEnumerated = True Then
					Return mvarServers
				End If

				'Set the properties to search for server
				Dim Scope As ResourceScopeEnum = ResourceScopeEnum.RESOURCE_GLOBALNET
				Dim ResourceType As ResourceTypeEnum = ResourceTypeEnum.RESOURCETYPE_ANY
				Dim Usage As ResourceUsageEnum = ResourceUsageEnum.RESOURCEUSAGE_CONTAINER
				Dim DisplayType As ResourceDisplayTypeEnum = ResourceDisplayTypeEnum.RESOURCEDISPLAYTYPE_SERVER

				'Reinitialize the shared collection, which will be populated by the members of the NETRESOURCE class
				mvarServers = New ArrayList

				'Enumerate the servers from the group
				mvarNetworkEnumeration = New NetworkEnumeration(mvarNetworkResource, Scope, ResourceType, Usage, DisplayType)

				'Add each server found to the collection
				For Each NetworkResource As NetResource.NetResourceStructure In mvarNetworkEnumeration
					Dim NetworkServer As New Server(NetworkResource.ToObject)
					mvarServers.Add(NetworkServer)
				Next

				' Set only after the loop ends, so a failed enumeration is retried on the next
				' read from a new empty list. After that every read returns this same list without
				' querying the network, and changes a caller makes to it stay in the cache.
				mvarIsServerEnumerated = True
				Return mvarServers
			End Get
		End Property
		#End Region

		#Region " Class Private Methods "
		''' <summary>
		''' Passes on each resource that the enumeration currently in the field reports.
		''' </summary>
		Private Sub mvarNetworkEnumeration_ResourceFound(ByVal Resource As NetResource) Handles mvarNetworkEnumeration.ResourceFound
			RaiseEvent ResourceFound(Resource)
		End Sub
		#End Region

		#Region " Internals Events "
		Friend Event ResourceFound(ByVal Resource As NetResource)
		#End Region


	End Class
End Namespace
