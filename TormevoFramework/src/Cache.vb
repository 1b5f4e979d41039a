' Keeps in-memory caches of objects in three forms: one object per type, single objects keyed by
' type plus integer ID, and lists keyed by type plus integer ID, each governed by per-type
' settings registered through the constructors or the Add methods. Retrieval checks memory first;
' for ID and list entries it may then load a serialized copy from machine-scope isolated storage,
' when the CacheUtilizesIsolatedStorage setting is "Y" and the type opted in. Once an entry is
' older than its storage span, a last-modified-date callback decides whether to keep it or rebuild
' it through the type's create callback. Adding an entry starts a background cleanup task for that
' dictionary if none is running, and each task evicts entries past their life span or beyond the
' per-type count. Storage files are named from the type name plus ID, and a marker file named from
' the executing assembly's version makes list reads wipe old files after a version change.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Configuration
Imports System.IO.IsolatedStorage
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Xml

Public Class Cache
	''' <summary>
	''' These defaults apply only to types that are cacheable because they derive from a registered
	''' base type: at most 10 entries per type, each kept 600 seconds.
	''' </summary>
	Private Const c_DefaultMaximumItemCount As Integer = 10
	Private Const c_DefaultLifeSpanSeconds As Integer = 600
	''' <summary>
	''' The marker file name is this prefix followed by the assembly version, and
	''' DeleteAllFilesFromIsolatedStorage finds all markers with a wildcard on this prefix.
	''' </summary>
	Private Const c_VersionFileNamePrefix As String = "Version"

	''' <summary>
	''' These per-type settings serve both the type-only cache and the integer-ID cache. StorageSpan
	''' stays zero unless the seven-argument AddCacheableType sets it, and with zero a stored entry
	''' is revalidated on every retrieval made after any time has passed.
	''' </summary>
	Private Class CacheConfigurationItem
#Region "Properties"
		Public MaximumItemCount As Integer
		Public LifeSpan As TimeSpan
		Public StorageSpan As TimeSpan
		Public WriteToIsolatedStorage As Boolean
		''' <summary>
		''' CreateItemFunction builds the object for an ID when it is not cached.
		''' GetLastModifiedDateFunction returns the source's current modified date for an ID, which
		''' is compared with the cached item's date.
		''' </summary>
		Public CreateItemFunction As Func(Of Integer, ICacheableWithID)
		Public GetLastModifiedDateFunction As Func(Of Integer, Date)
#End Region
	End Class

	''' <summary>
	''' This is the list counterpart of CacheConfigurationItem; its create function returns the
	''' whole sequence belonging to one ID.
	''' </summary>
	Private Class CacheConfigurationListItem
#Region "Properties"
		Public MaximumItemCount As Integer
		Public LifeSpan As TimeSpan
		Public StorageSpan As TimeSpan
		Public WriteToIsolatedStorage As Boolean
		Public CreateItemFunction As Func(Of Integer, IEnumerable(Of ICacheableWithID))
		Public GetLastModifiedDateFunction As Func(Of Integer, Date)
#End Region
	End Class

	''' <summary>
	''' This wrapper holds an object in the type-only cache together with the time it was stored; it
	''' is never written to isolated storage.
	''' </summary>
	Public Class CachedItem
#Region "Properties"
		Public Property Item As Object
		Public Property CacheTime As Date
#End Region
	End Class

	''' <summary>
	''' This wrapper is what DataContractSerializer writes to and reads from isolated storage, with
	''' the concrete item type supplied as a known type.
	''' </summary>
	<Serializable()>
	<DataContract()>
	Public Class CachedItemWithID
#Region "Properties"
		<DataMember()>
		Public Property Item As ICacheableWithID
		<DataMember()>
		Public Property CacheTime As Date
#End Region
	End Class

	''' <summary>
	''' LastModifiedTime holds the latest LastModifiedDate among the list's items, and it is
	''' compared with the callback's date to decide whether the list is stale.
	''' </summary>
	<Serializable()>
	<DataContract()>
	Public Class CachedListItemWithID
#Region "Properties"
		<DataMember()>
		Public Property Item As IEnumerable(Of ICacheableWithID)
		<DataMember()>
		Public Property CacheTime As Date
		<DataMember()>
		Public Property LastModifiedTime As Date
#End Region
	End Class

#Region "Constructor(s)"
	''' <summary>
	''' This constructor leaves every registration dictionary empty, so types must be registered
	''' afterwards through the Add methods.
	''' </summary>
	Public Sub New()
	End Sub
	''' <summary>
	''' Each tuple is (type, maximum item count, seconds to cache); TimeSpan(0, 0, 90) gives one
	''' minute thirty. Dictionary.Add throws if the same type appears twice.
	''' </summary>
	Public Sub New(ByVal ParamArray CacheTypes As Tuple(Of Type, Integer, Integer)())
		Array.ForEach(CacheTypes, Sub(CacheType)
									  m_CacheableTypes.Add(CacheType.Item1, New CacheConfigurationItem With {.MaximumItemCount = CacheType.Item2, .LifeSpan = New TimeSpan(0, 0, CacheType.Item3)})
								  End Sub)
	End Sub
	''' <summary>
	''' Used for adding caching with id controls
	''' </summary>
	''' <param name="CacheTypes"></param>
	Public Sub New(ByVal ParamArray CacheTypes As Tuple(Of Type, Integer, Integer, Func(Of Integer, ICacheableWithID), Func(Of Integer, Date))())
		' The tuple order is (type, max count, seconds, create function, last-modified function).
		' StorageSpan and WriteToIsolatedStorage keep their defaults, so these types never use
		' isolated storage and are revalidated on any retrieval made after time has passed.
		Array.ForEach(CacheTypes, Sub(CacheType)
									  m_CacheableTypesWithIntegerKey.Add(CacheType.Item1, New CacheConfigurationItem With {.MaximumItemCount = CacheType.Item2, .LifeSpan = New TimeSpan(0, 0, CacheType.Item3), .CreateItemFunction = CacheType.Item4, .GetLastModifiedDateFunction = CacheType.Item5})
								  End Sub)
	End Sub
	''' <summary>
	''' Used for adding caching with list functions
	''' </summary>
	''' <param name="CacheTypes"></param>
	Public Sub New(ByVal ParamArray CacheTypes As Tuple(Of Type, Integer, Integer, Boolean, Func(Of Integer, List(Of ICacheableWithID)), Func(Of Integer, Date))())
		' The tuple order is (type, max count, seconds, write-to-storage flag, create function,
		' last-modified function); a function returning List fits the IEnumerable field.
		' StorageSpan stays zero here as well.
		Array.ForEach(CacheTypes, Sub(CacheType)
									  m_CacheableListTypes.Add(CacheType.Item1, New CacheConfigurationListItem With {.MaximumItemCount = CacheType.Item2, .LifeSpan = New TimeSpan(0, 0, CacheType.Item3), .WriteToIsolatedStorage = CacheType.Item4, .CreateItemFunction = CacheType.Item5, .GetLastModifiedDateFunction = CacheType.Item6})
								  End Sub)
	End Sub
#End Region

#Region "Fields"
	''' <summary>
	''' GetCachingConfigurationItem checks this dictionary before the integer-key one, so a type
	''' registered in both resolves to this entry.
	''' </summary>
	Private m_CacheableTypes As New Dictionary(Of Type, CacheConfigurationItem)
	Private m_CacheableListTypes As New Dictionary(Of Type, CacheConfigurationListItem)
	Private m_CacheableTypesWithIntegerKey As New Dictionary(Of Type, CacheConfigurationItem) 'This is for cacheable objects that need to be fetched using something other than a string key...
	''' <summary>
	''' Subclasses of these types get the default settings through GetCachingConfigurationItem, but
	''' this applies only to lookups made through that method.
	''' </summary>
	Private m_CacheableBaseTypes As New List(Of Type)
	''' <summary>
	''' Each task field is Nothing while no cleanup loop runs for its dictionary. The matching _Add
	''' method starts a loop when it finds Nothing, and the cleanup routine sets the field back to
	''' Nothing once its dictionary is empty.
	''' </summary>
	Private m_CleanUpTask As Task = Nothing
	Private m_CleanUpListTask As Task = Nothing
	Private m_CleanUpWithIDTask As Task = Nothing
	''' <summary>
	''' The CacheCleanupInterval setting is read once, on first use, and defaults to 60 seconds;
	''' CInt throws if the setting is not numeric.
	''' </summary>
	Private m_CleanupIntervalInSeconds As Lazy(Of Integer) = New Lazy(Of Integer)(Function()
																					 Dim sCleanupIntervalInSeconds As String = System.Configuration.ConfigurationManager.AppSettings("CacheCleanupInterval")
																					 If sCleanupIntervalInSeconds Is Nothing Then Return 60
																					 Return CInt(sCleanupIntervalInSeconds)
																				 End Function)
#Disable Warning IDE1006 ' Naming Styles
	''' <summary>
	''' The CacheMaximumDiskSpaceUsage setting is read lazily and defaults to 1 when absent.
	''' </summary>
	Private m_MaximumDiskSpaceUsage As Lazy(Of Integer) = New Lazy(Of Integer)(Function()
#Enable Warning IDE1006 ' Naming Styles
																				  Dim sMaximumDiskSpaceUsage As String = System.Configuration.ConfigurationManager.AppSettings("CacheMaximumDiskSpaceUsage")
																				  If sMaximumDiskSpaceUsage Is Nothing Then Return 1
																				  Return CInt(sMaximumDiskSpaceUsage)
																			  End Function)
#Disable Warning IDE1006 ' Naming Styles
	''' <summary>
	''' Only the exact string "Y" enables isolated storage; "y" or "Yes" leave it off. This global
	''' switch is combined with each type's WriteToIsolatedStorage flag.
	''' </summary>
	Private m_CacheUtilizesIsolatedStorage As Lazy(Of Boolean) = New Lazy(Of Boolean)(Function()
#Enable Warning IDE1006 ' Naming Styles
																						 Dim sCacheUtilizesIsolatedStorage As String = System.Configuration.ConfigurationManager.AppSettings("CacheUtilizesIsolatedStorage")
																						 If sCacheUtilizesIsolatedStorage Is Nothing Then Return False
																						 If sCacheUtilizesIsolatedStorage = "Y" Then Return True
																						 Return False
																					 End Function)

	''' <summary>
	''' Tuple compares by value, so a newly built (type, ID) tuple finds the entry stored under an
	''' equal pair.
	''' </summary>
	Private m_MemoryCacheWithID As New ConcurrentDictionary(Of Tuple(Of Type, Integer), CachedItemWithID) 'This is used for caching items normall but not by string key.
	Private m_MemoryCacheListsWithID As New ConcurrentDictionary(Of Tuple(Of Type, Integer), CachedListItemWithID) 'This is used for caching items that are lists.
	''' <summary>
	''' Because the key is the type alone, this cache holds at most one object per type.
	''' </summary>
	Private m_MemoryCache As New ConcurrentDictionary(Of Type, CachedItem)
#End Region

#Region "Properties"
	''' <summary>
	''' Each property returns a snapshot list, so later changes to the dictionary do not affect it,
	''' but the wrappers in it are the live cached objects.
	''' </summary>
	Public ReadOnly Property CachedItems As List(Of CachedItem)
		Get
			Return (From _Item In m_MemoryCache.Values Select _Item).ToList
		End Get
	End Property

	Public ReadOnly Property CachedListItems As List(Of CachedListItemWithID)
		Get
			Return (From _Item In m_MemoryCacheListsWithID.Values Select _Item).ToList
		End Get
	End Property

	Public ReadOnly Property CachedItemsWithID As List(Of CachedItemWithID)
		Get
			Return (From _Item In m_MemoryCacheWithID.Values Select _Item).ToList
		End Get
	End Property
#End Region

#Region "Methods"
	''' <summary>
	''' This registers the type for the type-only cache, or for the ID cache with no callbacks. A
	''' duplicate type throws.
	''' </summary>
	Public Sub AddCacheableType(ByVal T As Type, ByVal MaximumItemCount As Integer, ByVal SecondsToCache As Integer)
		m_CacheableTypes.Add(T, New CacheConfigurationItem With {.MaximumItemCount = MaximumItemCount, .LifeSpan = New TimeSpan(0, 0, SecondsToCache)})
	End Sub

	''' <summary>
	''' This is the only registration that sets StorageSpan and WriteToIsolatedStorage for ID-keyed
	''' types. Retrieve(Of T) reads the callbacks from this dictionary.
	''' </summary>
	Public Sub AddCacheableType(ByVal T As Type, ByVal MaximumItemCount As Integer, ByVal SecondsToCache As Integer, ByVal SecondsToStore As Integer, ByVal WriteToIsolatedStorage As Boolean, ByVal CreateFunction As Func(Of Integer, ICacheableWithID), ByVal GetLastModifiedDateFunction As Func(Of Integer, Date))
		m_CacheableTypesWithIntegerKey.Add(T, New CacheConfigurationItem With {.MaximumItemCount = MaximumItemCount, .LifeSpan = New TimeSpan(0, 0, SecondsToCache), .StorageSpan = New TimeSpan(0, 0, SecondsToStore), .WriteToIsolatedStorage = WriteToIsolatedStorage, .CreateItemFunction = CreateFunction, .GetLastModifiedDateFunction = GetLastModifiedDateFunction})
	End Sub

	Public Sub AddCacheableListType(ByVal T As Type, ByVal MaximumItemCount As Integer, ByVal SecondsToCache As Integer, ByVal SecondsToStore As Integer, ByVal WriteToIsolatedStoarage As Boolean, ByVal CreateFunction As Func(Of Integer, IEnumerable(Of ICacheableWithID)), ByVal GetLastModifiedDateFunction As Func(Of Integer, Date))
		m_CacheableListTypes.Add(T, New CacheConfigurationListItem With {.MaximumItemCount = MaximumItemCount, .LifeSpan = New TimeSpan(0, 0, SecondsToCache), .StorageSpan = New TimeSpan(0, 0, SecondsToStore), .WriteToIsolatedStorage = WriteToIsolatedStoarage, .CreateItemFunction = CreateFunction, .GetLastModifiedDateFunction = GetLastModifiedDateFunction})
	End Sub

	''' <summary>
	''' A registered base type makes every subclass cacheable with the default count and life span.
	''' </summary>
	Public Sub AddCacheableBaseType(ByVal T As Type)
		m_CacheableBaseTypes.Add(T)
	End Sub

	''' <summary>
	''' Returns the type's cached instance if there is one. Otherwise it creates an instance through
	''' reflection with no arguments and caches it only when the type is configured and
	''' IsItemCachable agrees. An unconfigured type therefore gets a fresh object on each call.
	''' </summary>
	Public Function Retrieve(ByVal T As Type) As Object
		If T Is Nothing Then Return Nothing

		Dim CachingConfigurationItem As CacheConfigurationItem = GetCachingConfigurationItem(T)

		Dim CachedItem As CachedItem = Nothing
		m_MemoryCache.TryGetValue(T, CachedItem)

		If CachedItem Is Nothing Then
			CachedItem = New CachedItem With {.Item = T.InvokeMember("New", BindingFlags.CreateInstance, Nothing, Nothing, Nothing), .CacheTime = DateTime.Now}
			Dim bIsItemCachable As Boolean = IsItemCachable(CachedItem.Item)

			If CachingConfigurationItem IsNot Nothing AndAlso bIsItemCachable Then
				_Add(CachedItem.Item)
			End If
		End If

		Return CachedItem.Item
	End Function

	''' <summary>
	''' The lookup order is memory, then isolated storage, then a last-modified check once
	''' StorageSpan has passed, then the create callback. For example, with StorageSpan 300 s and an
	''' entry cached 400 s ago, the callback runs. If the item's date is older than the returned
	''' date, the item is rebuilt; otherwise CacheTime restarts and the next check waits another 300
	''' s.
	''' </summary>
	Public Function Retrieve(Of T As ICacheableWithID)(ByVal ID As Integer) As T
		Dim ObjectType As Type = GetType(T)
		Dim CachingConfigurationItem As CacheConfigurationItem = Me.GetCachingConfigurationItem(ObjectType)

		Dim ObjectTypeAndID As New Tuple(Of Type, Integer)(ObjectType, ID)
		Dim CachedItemWithID As CachedItemWithID = Nothing
		m_MemoryCacheWithID.TryGetValue(ObjectTypeAndID, CachedItemWithID)

		'If not getting the item from the memory cache, check if it is there in the isolated storage.
		Dim bRequeue As Boolean = False
		' bRequeue marks an item that came from storage rather than memory, so that it is put back
		' into the memory dictionary at the end.
		If m_CacheUtilizesIsolatedStorage.Value AndAlso CachingConfigurationItem.WriteToIsolatedStorage AndAlso CachedItemWithID Is Nothing Then
			CachedItemWithID = ReadFromIsolatedStorage(ObjectType, ID)
			If CachedItemWithID IsNot Nothing Then bRequeue = True
		End If

		Dim dtLastModified As Date = Date.MinValue 'minvalue because we don't need to check on modified dates if we are simply creating the item again in the cache.
		If CachedItemWithID IsNot Nothing Then 'If the cached memory storage has expired, recheck if the object is still the same.

			If DateTime.Now.Subtract(CachedItemWithID.CacheTime) > CachingConfigurationItem.StorageSpan Then   '6/9/16 when cachedto storage, then when we are to check for modifieddate, if after the storage time then check, otherwise use the last modified time stored...
				dtLastModified = m_CacheableTypesWithIntegerKey(ObjectType).GetLastModifiedDateFunction.Invoke(ID)
				If CachedItemWithID.Item.LastModifiedDate < dtLastModified Then 'If cached object date is less than the last modifiedDate, remove from cache...
					' TryRemove writes the removed value, or Nothing, into CachedItemWithID. The
					' next line clears it either way, so the create path runs.
					m_MemoryCacheWithID.TryRemove(ObjectTypeAndID, CachedItemWithID)
					CachedItemWithID = Nothing
				Else '...otherwise, reset the cache time.
					' This mutates the wrapper held in memory, so the revalidation clock restarts
					' for every caller.
					CachedItemWithID.CacheTime = DateTime.Now
				End If
			End If
		End If

		If CachingConfigurationItem IsNot Nothing Then 'If cachedItem is nothing or was expired and by the last modified date, get the item.
			If CachedItemWithID Is Nothing Then 'It is not in the cache because time passed expired it...
				' The create callback is called with the requested ID, and its result is stamped
				' with the current time.
				CachedItemWithID = New CachedItemWithID With {.Item = Me.m_CacheableTypesWithIntegerKey(ObjectType).CreateItemFunction.Invoke(ID), .CacheTime = DateTime.Now}
				If CachedItemWithID.Item IsNot Nothing Then 'it should never be, but if the item cannot be created in the function map, then this won't be either...
					'THREAD CONCERN: We do a cleanup every X time.  The problem is that the item can be deleted from the memory cache between the adding of it in the other thread and then checking for it and if it exists in this threads.
					' Basically, if another thread doesn't add by the time when it is going back to get it does then it will create an item to add and this will get overwritten sequentially.  
					' The intent was to make sure that when you get an item that you would always get the latest version, that way I would know that if doing
					' two different calls that I would not get a re-add of old data that does not match correctly.
					If CachedItemWithID.Item.LastModifiedDate < dtLastModified Then CachedItemWithID.Item.LastModifiedDate = dtLastModified
					' Passing ID keys the entry by the requested ID rather than by the item's own
					' ID property, unless ID is 0 or less.
					_Add(CachedItemWithID.Item, ID)
				End If

				' The wrapper written to storage is the one built just above, keyed on disk by
				' type name plus the requested ID.
				If m_CacheUtilizesIsolatedStorage.Value AndAlso CachingConfigurationItem.WriteToIsolatedStorage Then WriteToIsolatedStorage(ObjectType, ID, CachedItemWithID)
			Else
				' An item loaded from storage is returned as it is, and this call also puts it
				' back into memory.
				If bRequeue Then _Add(CachedItemWithID.Item)
			End If
		End If

		Return CachedItemWithID.Item
	End Function

	''' <summary>
	''' Follows the same steps as Retrieve(Of T), but staleness is judged by LastModifiedTime. For
	''' example, items modified at 10:00 and 10:05 give 10:05; a callback date of 10:07 forces a
	''' rebuild, while 10:05 keeps the list and restarts CacheTime.
	''' </summary>
	Public Function RetrieveList(Of T As ICacheableWithID)(ByVal ID As Integer) As IEnumerable(Of ICacheableWithID)
		Dim ObjectType As Type = GetType(T)
		Dim CachingConfigurationItem As CacheConfigurationListItem = Me.GetCachingConfigurationListItem(ObjectType)

		Dim ObjectTypeAndID As New Tuple(Of Type, Integer)(ObjectType, ID)
		Dim CachedItemWithID As CachedListItemWithID = Nothing
		m_MemoryCacheListsWithID.TryGetValue(ObjectTypeAndID, CachedItemWithID)

		Dim bRequeue As Boolean = False
		If m_CacheUtilizesIsolatedStorage.Value AndAlso CachingConfigurationItem.WriteToIsolatedStorage AndAlso CachedItemWithID Is Nothing Then
			CachedItemWithID = ReadListFromIsolatedStorage(ObjectType, ID)
			If CachedItemWithID IsNot Nothing Then
				bRequeue = True
				' The date is recomputed from the loaded items. Lists are written to storage only
				' when non-empty, so Max always has at least one date here.
				CachedItemWithID.LastModifiedTime = (From _i In CachedItemWithID.Item Select _i.LastModifiedDate).Max
			End If
		End If

		If CachedItemWithID IsNot Nothing Then
			If DateTime.Now.Subtract(CachedItemWithID.CacheTime) > CachingConfigurationItem.StorageSpan Then
				Dim dtLastModified As Date = Me.GetCachingConfigurationListItem(ObjectType).GetLastModifiedDateFunction.Invoke(ID)
				If CachedItemWithID.LastModifiedTime < dtLastModified Then
					m_MemoryCacheListsWithID.TryRemove(ObjectTypeAndID, CachedItemWithID)
					CachedItemWithID = Nothing
				Else '...otherwise, reset the cache time...
					CachedItemWithID.CacheTime = DateTime.Now
				End If
			End If
		End If

		If CachingConfigurationItem IsNot Nothing Then
			If CachedItemWithID Is Nothing Then 'it was not in the memory cache.
				CachedItemWithID = New CachedListItemWithID()
				CachedItemWithID.Item = Me.GetCachingConfigurationListItem(ObjectType).CreateItemFunction.Invoke(ID)
				' An empty result is returned but neither cached nor stored, so the next call
				' invokes the create callback again.
				If CachedItemWithID.Item.Count > 0 Then
					Dim dtMaximumTime As Date = (From _i In CachedItemWithID.Item Select _i.LastModifiedDate).Max
					CachedItemWithID.CacheTime = DateTime.Now
					CachedItemWithID.LastModifiedTime = dtMaximumTime
					' _AddList stores its own wrapper holding the same list and date. The local
					' wrapper is the one written to storage.
					_AddList(CachedItemWithID.Item, ObjectType, ID, dtMaximumTime)
					If m_CacheUtilizesIsolatedStorage.Value AndAlso CachingConfigurationItem.WriteToIsolatedStorage Then WriteListToIsolatedStorage(ObjectType, ID, CachedItemWithID)
				End If
			Else
				' A list loaded from storage goes back into memory with its recomputed
				' LastModifiedTime.
				If bRequeue Then _AddList(CachedItemWithID.Item, ObjectType, ID, CachedItemWithID.LastModifiedTime)
			End If
		End If

		Return CachedItemWithID.Item
	End Function

	''' <summary>
	''' The Object overload feeds the type-only cache, and the ICacheableWithID overload feeds the
	''' ID cache, keyed by the value's ID property.
	''' </summary>
	Public Sub Add(ByVal Value As Object)
		_Add(Value)
	End Sub

	Public Sub Add(ByVal Value As ICacheableWithID)
		_Add(Value)
	End Sub

	''' <summary>
	''' Keys the entry by the value's runtime type and does nothing when that type is unconfigured.
	''' The update delegate returns OldValue, so an existing entry and its CacheTime are kept and
	''' the new value is discarded.
	''' </summary>
	Private Sub _Add(ByVal Value As Object)
		Dim ObjectType As Type = Value.GetType
		Dim CachingConfigurationItem As CacheConfigurationItem = Me.GetCachingConfigurationItem(ObjectType)
		If CachingConfigurationItem Is Nothing Then Exit Sub

		Dim NewItem As New CachedItem With {.Item = Value, .CacheTime = DateTime.Now}
		m_MemoryCache.AddOrUpdate(ObjectType, NewItem, Function(Key, OldValue)
														   Return OldValue
													   End Function)

		'Start the cleanup thread if it is not started already.
		If m_CleanUpTask Is Nothing Then m_CleanUpTask = Task.Factory.StartNew(AddressOf CleanUp)
	End Sub

	''' <summary>
	''' When the key already exists, the stored item is kept and only its CacheTime is refreshed.
	''' Adding ID 5 twice therefore leaves the first instance in place with a newer time.
	''' </summary>
	Private Sub _Add(ByVal Value As ICacheableWithID, Optional ByVal ID As Integer = 0)
		Dim CachingConfigurationItem As CacheConfigurationItem = Me.GetCachingConfigurationItem(Value.GetType)
		If CachingConfigurationItem Is Nothing Then Exit Sub

		Dim ObjectTypeAndID As Tuple(Of Type, Integer) = Nothing
		' A positive ID overrides Value.ID; 0, the default, or a negative ID falls back to the
		' item's own ID.
		If ID > 0 Then
			ObjectTypeAndID = New Tuple(Of Type, Integer)(Value.GetType, ID)
		Else
			ObjectTypeAndID = New Tuple(Of Type, Integer)(Value.GetType, Value.ID)
		End If

		Dim NewItem As New CachedItemWithID With {.Item = Value, .CacheTime = DateTime.Now}
		m_MemoryCacheWithID.AddOrUpdate(ObjectTypeAndID, NewItem, Function(Key, OldValue)
																	OldValue.CacheTime = DateTime.Now
																	Return OldValue
																End Function)

		'Start the cleanup thread if it is not started already.
		If m_CleanUpWithIDTask Is Nothing Then m_CleanUpWithIDTask = Task.Factory.StartNew(AddressOf CleanUpWithID)
	End Sub

	''' <summary>
	''' MaxTime becomes LastModifiedTime only for a new entry. An existing entry keeps its list and
	''' date, and only its CacheTime is refreshed.
	''' </summary>
	Private Sub _AddList(ByVal Value As IEnumerable(Of ICacheableWithID), ByVal T As Type, ByVal ID As Integer, ByVal MaxTime As Date)
		Dim CachingConfigurationItem As CacheConfigurationListItem = Me.GetCachingConfigurationListItem(T)
		If CachingConfigurationItem Is Nothing Then Exit Sub

		Dim ObjectTypeAndID As New Tuple(Of Type, Integer)(T, ID)
		Dim NewItem As New CachedListItemWithID With {.Item = Value, .CacheTime = DateTime.Now, .LastModifiedTime = MaxTime}

		m_MemoryCacheListsWithID.AddOrUpdate(ObjectTypeAndID, NewItem, Function(Key, OldValue)
																		   OldValue.CacheTime = DateTime.Now
																		   Return OldValue
																	   End Function)

		If m_CleanUpListTask Is Nothing Then m_CleanUpListTask = Task.Factory.StartNew(AddressOf CleanUpListWithID)
	End Sub

	''' <summary>
	''' Removes whatever object is cached under the value's runtime type, which need not be this
	''' same instance.
	''' </summary>
	Public Sub Remove(ByVal Value As Object)
		Dim CachedItem As CachedItem = Nothing
		m_MemoryCache.TryRemove(Value.GetType, CachedItem)
	End Sub

	''' <summary>
	''' Removes both the memory entry and its file. The file deletion opens the machine store even
	''' when isolated storage is switched off.
	''' </summary>
	Public Sub Remove(ByVal Value As ICacheableWithID)
		Dim ObjectType As Type = Value.GetType
		Dim CachedItemWithID As CachedItemWithID = Nothing
		m_MemoryCacheWithID.TryRemove(New Tuple(Of Type, Integer)(ObjectType, Value.ID), CachedItemWithID)
		DeleteFromIsolatedStorage(ObjectType, Value.ID)
	End Sub

	''' <summary>
	''' List files and single-item files share the type-name-plus-ID naming, so this deletes
	''' whichever file carries that name.
	''' </summary>
	Public Sub RemoveList(ByVal type As Type, ByVal typeID As Integer)
		Dim CachedItemList As CachedListItemWithID = Nothing
		m_MemoryCacheListsWithID.TryRemove(New Tuple(Of Type, Integer)(type, typeID), CachedItemList)
		DeleteFromIsolatedStorage(type, typeID)
	End Sub

	''' <summary>
	''' Deletes files only for keys currently in the two ID dictionaries, so files whose entries
	''' were already evicted remain. Enumerating a ConcurrentDictionary does not throw when entries
	''' change meanwhile.
	''' </summary>
	Public Sub DeleteIsolatedStorage()
		For Each _Pair In m_MemoryCacheListsWithID
			DeleteFromIsolatedStorage(_Pair.Key.Item1, _Pair.Key.Item2)
		Next

		For Each _Pair In m_MemoryCacheWithID
			DeleteFromIsolatedStorage(_Pair.Key.Item1, _Pair.Key.Item2)
		Next
	End Sub

	''' <summary>
	'''  Checks if the type(from T) is one that is designated to be cached, or should be look for a basetype.
	''' </summary>
	''' <param name="T"></param>
	Private Function GetCachingConfigurationItem(ByVal T As Type) As CacheConfigurationItem
		' Lookup order is type-only registrations, then integer-key registrations, then base
		' types. A base-type match builds a new default object on every call, so changes made to
		' it are not kept.
		If m_CacheableTypes.ContainsKey(T) Then Return m_CacheableTypes(T)
		If m_CacheableTypesWithIntegerKey.ContainsKey(T) Then Return m_CacheableTypesWithIntegerKey(T)

		Dim ConfigurationItem As CacheConfigurationItem = Nothing
		' Every base type is tested, and if several match, the last one wins with identical
		' defaults. IsSubclassOf is false for the type itself and for interfaces.
		m_CacheableBaseTypes.ForEach(Sub(BaseType)
										 If T.IsSubclassOf(BaseType) Then
											 ConfigurationItem = New CacheConfigurationItem With {.MaximumItemCount = c_DefaultMaximumItemCount, .LifeSpan = New TimeSpan(0, 0, c_DefaultLifeSpanSeconds)}
										 End If
									 End Sub)
		If ConfigurationItem Is Nothing Then
		End If
		Return ConfigurationItem
	End Function

	''' <summary>
	'''  Checks if the type(from T) is one that is designated to be cached as a list.
	''' </summary>
	''' <param name="T"></param>
	Private Function GetCachingConfigurationListItem(ByVal T As Type) As CacheConfigurationListItem
		' Matches only exact registered types, with no base-type fallback, and otherwise returns
		' Nothing.
		If m_CacheableListTypes.ContainsKey(T) Then Return m_CacheableListTypes(T)
		Dim I As CacheConfigurationListItem = Nothing
		If I Is Nothing Then
		End If
		Return I
	End Function

	''' <summary>
	''' Evicts from the type-only cache. Each key is unique, so every group holds one entry, and the
	''' count rule fires only when MaximumItemCount is below 1; the life-span rule does the real
	''' eviction.
	''' </summary>
	Private Sub CleanUp()
		If m_MemoryCache.Count = 0 Then
			m_CleanUpTask = Nothing
			Exit Sub
		End If

		Dim TypesToCleanup As New ConcurrentBag(Of Type)

		Try
			Dim Groups = From _Group In m_MemoryCache Group _Group By Type = _Group.Key Into g = Group Select g, Type
			Groups.AsParallel.ForAll(Sub(Group)
										 Dim CacheConfigurationItem As CacheConfigurationItem = GetCachingConfigurationItem(Group.Type)
										 If Group.g.Count > CacheConfigurationItem.MaximumItemCount Then
											 Dim KeysToRemove As IEnumerable(Of Type) = (From _Item In Group.g Order By _Item.Value.CacheTime Descending Skip CacheConfigurationItem.MaximumItemCount Select _Item.Key)
											 KeysToRemove.AsParallel.ForAll(Sub(Key) TypesToCleanup.Add(Key))
										 End If
										 'This is the remove your cache item policy.
										 Group.g.AsParallel.ForAll(Sub(Item)
																	   ' For example, with a LifeSpan of 600 s, an entry
																	   ' stored 601 s ago is queued for removal.
																	   If DateTime.Now.Subtract(Item.Value.CacheTime) > CacheConfigurationItem.LifeSpan Then
																		   TypesToCleanup.Add(Item.Key)
																	   End If
																   End Sub)
									 End Sub)

			Dim CachedItem As CachedItem = Nothing
			' The lambda is a Function because TryRemove returns Boolean. The shared out variable
			' only receives removed values, and those values are not used.
			TypesToCleanup.AsParallel.ForAll(Function(Key) m_MemoryCache.TryRemove(Key, CachedItem))
		Catch Exception As Exception
		End Try

		If m_MemoryCacheWithID.Count > 0 Then
			Task.Factory.StartNew(AddressOf CleanUp)
		Else
			m_CleanUpTask = Nothing 'This should signal us to restart the thread.
		End If
	End Sub

	Private Sub CleanUpWithID()
		If m_MemoryCacheWithID.Count = 0 Then
			m_CleanUpWithIDTask = Nothing
			Exit Sub
		End If
		' The pass sleeps first, blocking its pool thread for the interval; the default of 60
		' becomes 60000 ms.
		Threading.Thread.Sleep(m_CleanupIntervalInSeconds.Value * 1000)

		Dim TypesToCleanup As New ConcurrentBag(Of Tuple(Of Type, Integer))

		Try
			Dim Groups = From _Group In m_MemoryCacheWithID Group _Group By Type = _Group.Key.Item1 Into g = Group Select g, Type
			Groups.AsParallel.ForAll(Sub(Group)
										 Dim CacheConfigurationItem As CacheConfigurationItem = GetCachingConfigurationItem(Group.Type)
										 ' The newest MaximumItemCount entries by CacheTime are
										 ' kept. With a maximum of 10 and 13 entries of one type,
										 ' sorting newest first and skipping 10 queues the 3
										 ' oldest.
										 If Group.g.Count > CacheConfigurationItem.MaximumItemCount Then
											 Dim KeysToRemove As IEnumerable(Of Tuple(Of Type, Integer)) = (From _Item In Group.g Order By _Item.Value.CacheTime Descending Skip CacheConfigurationItem.MaximumItemCount Select _Item.Key)
											 KeysToRemove.AsParallel.ForAll(Sub(Key) TypesToCleanup.Add(Key))
										 End If
										 'This is the remove your cache item policy.
										 Group.g.AsParallel.ForAll(Sub(Item)
																	   ' CacheTime changes only on add, on re-add, or on
																	   ' revalidation, so an entry read often from memory
																	   ' can still expire. An entry queued by both rules is
																	   ' simply tried twice, and the second TryRemove
																	   ' returns False.
																	   If DateTime.Now.Subtract(Item.Value.CacheTime) > CacheConfigurationItem.LifeSpan Then
																		   TypesToCleanup.Add(Item.Key)
																	   End If
																   End Sub)
									 End Sub)

			Dim CachedItemWithID As CachedItemWithID = Nothing
			' Any exception thrown in the pass is swallowed by the Catch, and the rescheduling
			' below still runs.
			TypesToCleanup.AsParallel.ForAll(Function(Key) m_MemoryCacheWithID.TryRemove(Key, CachedItemWithID))
		Catch Exception As Exception
		End Try

		' While entries remain, each pass schedules the next one as a new task. Clearing
		' m_CleanUpWithIDTask lets the next _Add start the loop again.
		If m_MemoryCacheWithID.Count > 0 Then
			Task.Factory.StartNew(AddressOf CleanUpWithID)
		Else
			m_CleanUpWithIDTask = Nothing 'This should signal us to restart the thread.
		End If
	End Sub

	''' <summary>
	''' Mirrors CleanUpWithID for lists, using the exact-type list settings.
	''' </summary>
	Private Sub CleanUpListWithID()
		If m_MemoryCacheListsWithID.Count = 0 Then
			m_CleanUpListTask = Nothing
			Exit Sub
		End If
		Threading.Thread.Sleep(m_CleanupIntervalInSeconds.Value * 1000)

		Dim TypesToCleanup As New ConcurrentBag(Of Tuple(Of Type, Integer))

		Try
			Dim Groups = From _Group In m_MemoryCacheListsWithID Group _Group By Type = _Group.Key.Item1 Into g = Group Select g, Type
			Groups.AsParallel.ForAll(Sub(Group)
										 Dim CacheConfigurationItem As CacheConfigurationListItem = GetCachingConfigurationListItem(Group.Type)
										 If Group.g.Count > CacheConfigurationItem.MaximumItemCount Then
											 Dim KeysToRemove As IEnumerable(Of Tuple(Of Type, Integer)) = (From _Item In Group.g Order By _Item.Value.CacheTime Descending Skip CacheConfigurationItem.MaximumItemCount Select _Item.Key)
											 KeysToRemove.AsParallel.ForAll(Sub(Key) TypesToCleanup.Add(Key))
										 End If
										 'This is the remove your cache item policy.
										 Group.g.AsParallel.ForAll(Sub(Item)
																	   If DateTime.Now.Subtract(Item.Value.CacheTime) > CacheConfigurationItem.LifeSpan Then
																		   TypesToCleanup.Add(Item.Key)
																	   End If
																   End Sub)
									 End Sub)

			Dim CachedItemList As CachedListItemWithID = Nothing
			TypesToCleanup.AsParallel.ForAll(Function(Key) m_MemoryCacheListsWithID.TryRemove(Key, CachedItemList))
		Catch Exception As Exception
		End Try

		If m_MemoryCacheListsWithID.Count > 0 Then
			Task.Factory.StartNew(AddressOf CleanUpListWithID)
		Else
			m_CleanUpListTask = Nothing 'This should signal us to restart the thread.
		End If
	End Sub
#End Region

#Region "Cache Extension"
	'Version-06/02/16-Cache this data because getting them one by one is dumb...
	Private Function CreateIsolatedStorageFileName(ByVal T As Type, ByVal ID As Integer) As String
		' Uses the type's short Name without its namespace; type Order with ID 42 becomes
		' "Order42".
		Return T.Name & ID.ToString
	End Function

	Private Function CreateVersionNumberFileName() As String
		' Appends the executing assembly's four-part version to the prefix, so each build version
		' gets its own marker.
		Return c_VersionFileNamePrefix & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
	End Function

	''' <summary>
	''' Unlike the list read, this one performs no version check. An empty file yields Nothing, and
	''' a SerializationException wipes every registered type's files and the markers before
	''' returning Nothing.
	''' </summary>
	Private Function ReadFromIsolatedStorage(ByVal T As Type, ByVal ID As Integer) As CachedItemWithID
		Using IsolatedStore As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		Dim sFileName As String = CreateIsolatedStorageFileName(T, ID)
		If IsolatedStore.FileExists(sFileName) Then
			Using fsIsolatedStorageStream = New System.IO.IsolatedStorage.IsolatedStorageFileStream(sFileName, IO.FileMode.Open, IsolatedStore)
				If fsIsolatedStorageStream.Length <> 0 Then
					Using XmlReader As XmlDictionaryReader = XmlDictionaryReader.CreateBinaryReader(fsIsolatedStorageStream, XmlDictionaryReaderQuotas.Max)
						' The item's type is passed as a known type so the ICacheableWithID
						' property can be deserialized into its concrete class.
						Dim ObjectSerializer As New DataContractSerializer(GetType(CachedItemWithID), {T})
						Try
							Return ObjectSerializer.ReadObject(XmlReader)
						Catch SerializationException As Runtime.Serialization.SerializationException
							DeleteAllFilesFromIsolatedStorage()
							Return Nothing
						End Try
					End Using
				End If
			End Using
		End If
		Return Nothing
		End Using
	End Function

	Private Function ReadListFromIsolatedStorage(ByVal T As Type, ByVal ID As Integer) As CachedListItemWithID
		Using IsolatedStore As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		Dim sFileName As String = CreateIsolatedStorageFileName(T, ID)
		If IsolatedStore.FileExists(sFileName) Then
			' When the marker for the current version is missing, this call wipes storage, writes
			' a new marker and returns False. The first list read after a version change therefore
			' always misses.
			If IsIsolatedStorageDataStillTheSameVersion() Then
				Using fsIsolatedStorageStream = New System.IO.IsolatedStorage.IsolatedStorageFileStream(sFileName, IO.FileMode.Open, IsolatedStore)
					If fsIsolatedStorageStream.Length <> 0 Then
						Using XmlReader As XmlDictionaryReader = XmlDictionaryReader.CreateBinaryReader(fsIsolatedStorageStream, XmlDictionaryReaderQuotas.Max)
							Dim ObjectSerializer As New DataContractSerializer(GetType(CachedListItemWithID), {T})
							Try
								Return ObjectSerializer.ReadObject(XmlReader)
							Catch SerializationException As Runtime.Serialization.SerializationException
								DeleteAllFilesFromIsolatedStorage()
								Return Nothing
							End Try
						End Using
					End If
				End Using
			End If
		End If
		Return Nothing
		End Using
	End Function

	''' <summary>
	''' FileMode.Create overwrites an existing file. On any failure the partial file is deleted and
	''' the exception is rethrown, so it reaches the Retrieve caller.
	''' </summary>
	Private Sub WriteToIsolatedStorage(ByVal T As Type, ByVal ID As Integer, ByVal _Item As CachedItemWithID)
		Dim FileName As String = CreateIsolatedStorageFileName(T, ID)
		Using IsolatedStorage As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		Try
			Using StorageSpace As New System.IO.IsolatedStorage.IsolatedStorageFileStream(FileName, IO.FileMode.Create, IsolatedStorage)
				Using xmlWriter As System.Xml.XmlDictionaryWriter = System.Xml.XmlDictionaryWriter.CreateBinaryWriter(StorageSpace)
					Dim ObjectSerializer As New DataContractSerializer(GetType(CachedItemWithID), {T})
					ObjectSerializer.WriteObject(xmlWriter, _Item)
				End Using
			End Using
		Catch Exception As Exception
			IsolatedStorage.DeleteFile(FileName)
			' Throw with no argument keeps the original stack trace.
			Throw
		End Try
		End Using
	End Sub

	''' <summary>
	''' Writes the same way as WriteToIsolatedStorage but with the list wrapper's contract, so the
	''' file format matches ReadListFromIsolatedStorage.
	''' </summary>
	Private Sub WriteListToIsolatedStorage(ByVal T As Type, ByVal ID As Integer, ByVal _Item As CachedListItemWithID)
		Dim FileName As String = CreateIsolatedStorageFileName(T, ID)
		Using IsolatedStorage As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		Try
			Using StorageSpace As New System.IO.IsolatedStorage.IsolatedStorageFileStream(FileName, IO.FileMode.Create, IsolatedStorage)
				Using xmlWriter As System.Xml.XmlDictionaryWriter = System.Xml.XmlDictionaryWriter.CreateBinaryWriter(StorageSpace)
					Dim ObjectSerializer As New DataContractSerializer(GetType(CachedListItemWithID), {T})
					ObjectSerializer.WriteObject(xmlWriter, _Item)
				End Using
			End Using
		Catch Exception As Exception
			IsolatedStorage.DeleteFile(FileName)
			Throw
		End Try
		End Using
	End Sub

	Private Sub DeleteFromIsolatedStorage(ByVal T As Type, ByVal ID As Integer)
		Dim FileName As String = CreateIsolatedStorageFileName(T, ID)
		Using IsolatedStorage As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		' Deleting a file that is absent does nothing.
		If IsolatedStorage.FileExists(FileName) Then IsolatedStorage.DeleteFile(FileName)
		End Using
	End Sub

	''' <summary>
	'''  Deletes every file from isolated storage.
	''' </summary>
	''' <remarks>  I'm using a wildcard character * to do this, look up isolated storage and wildcard to verify it is ok.</remarks>
	Private Sub DeleteAllFilesFromIsolatedStorage()
		' Deletes by name prefix for every type in all three registration dictionaries. "Order*"
		' also matches files of any type whose name begins with Order, such as OrderLine.
		Using IsolatedStorage As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		For Each _kvp As KeyValuePair(Of Type, CacheConfigurationListItem) In m_CacheableListTypes
			Dim SearchPattern As String = _kvp.Key.Name & "*"
			Dim FileNames As String() = IsolatedStorage.GetFileNames(SearchPattern)
			For Each _FileName In FileNames
				If IsolatedStorage.FileExists(_FileName) Then IsolatedStorage.DeleteFile(_FileName)
			Next
		Next

		For Each _kvp As KeyValuePair(Of Type, CacheConfigurationItem) In m_CacheableTypes
			Dim SearchPattern As String = _kvp.Key.Name & "*"
			Dim FileNames As String() = IsolatedStorage.GetFileNames(SearchPattern)
			For Each _FileName In FileNames
				If IsolatedStorage.FileExists(_FileName) Then IsolatedStorage.DeleteFile(_FileName)
			Next
		Next

		For Each _kvp As KeyValuePair(Of Type, CacheConfigurationItem) In m_CacheableTypesWithIntegerKey
			Dim SearchPattern As String = _kvp.Key.Name & "*"
			Dim FileNames As String() = IsolatedStorage.GetFileNames(SearchPattern)
			For Each _FileName In FileNames
				If IsolatedStorage.FileExists(_FileName) Then IsolatedStorage.DeleteFile(_FileName)
			Next
		Next

		' Removing every marker means the next list read writes a fresh marker and reports a
		' version mismatch.
		Dim VersionFileNames As String() = IsolatedStorage.GetFileNames(c_VersionFileNamePrefix & "*")
		For Each _FileName In VersionFileNames
			If IsolatedStorage.FileExists(_FileName) Then IsolatedStorage.DeleteFile(_FileName)
		Next
		End Using
	End Sub

	''' <summary>
	'''  Checks to see if the isolated storage files are compatible with the current version of the code.
	''' </summary>
	Private Function IsIsolatedStorageDataStillTheSameVersion() As Boolean
		' Returns True only when the current version's marker exists. Its content, the file name
		' itself, is never read back; only its existence matters. The wipe also clears markers of
		' other versions, leaving a single marker afterwards.
		Using IsolatedStorage As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetMachineStoreForAssembly
		Dim sFileName As String = CreateVersionNumberFileName()

		If IsolatedStorage.FileExists(sFileName) Then Return True
		DeleteAllFilesFromIsolatedStorage()
		Using StorageSpace As New System.IO.IsolatedStorage.IsolatedStorageFileStream(sFileName, IO.FileMode.Create, IsolatedStorage)
			Using xmlWriter As System.Xml.XmlDictionaryWriter = System.Xml.XmlDictionaryWriter.CreateBinaryWriter(StorageSpace)
				Dim ObjectSerializer As New DataContractSerializer(GetType(String))
				ObjectSerializer.WriteObject(xmlWriter, sFileName)
			End Using
		End Using
		Return False
		End Using
	End Function
#End Region

#Region "Helpers"
	''' <summary>
	''' Reads a public property named IsCachable through reflection and converts its value to
	''' Boolean. A type without that property counts as cachable, and Nothing never does.
	''' </summary>
	Private Function IsItemCachable(ByVal item As Object) As Boolean
		If item Is Nothing Then Return False
		Dim itemType As Type = item.GetType()
		Dim propItem As PropertyInfo = itemType.GetProperty("IsCachable")
		If propItem IsNot Nothing Then
			Return propItem.GetValue(item, Nothing)
		Else
			Return True
		End If
	End Function
#End Region
End Class
