Namespace Tormevo.Model
    ''' <summary>
    ''' The client's memory cache of records the screens read again and again: single records by ID
    ''' (a family, an individual) and lists by the ID they belong to (a clinic's holidays; 0 for a
    ''' list of the whole state). A record is read through the loader of its type on first use and
    ''' kept until Remove evicts it, which the screens do after saving a change to it.
    ''' </summary>
    Public NotInheritable Class Cache

        Private Shared ReadOnly s_Items As New System.Collections.Concurrent.ConcurrentDictionary(Of Tuple(Of Type, Integer), Object)
        Private Shared ReadOnly s_Loaders As New System.Collections.Concurrent.ConcurrentDictionary(Of Type, Func(Of Integer, Object))

        Shared Sub New()
            AddLoader(Of Family)(Function(ID) DataServicesFactory.GetFamilyDataservice().GetMultipleFamilies(New List(Of Integer) From {ID}).FirstOrDefault())
            AddLoader(Of Woman)(Function(ID) Woman.LoadWoman(ID))
            AddLoader(Of Child)(Function(ID) Child.LoadChild(ID))
            ' An application is kept under its individual's ID.
            AddLoader(Of Application)(Function(ID) DataServicesFactory.GetCertificationDataService().GetApplicationByIndividualID(ID))
            AddLoader(Of List(Of NavPage))(Function(ID) NavPage.GetNavPages().ToList())
            AddLoader(Of List(Of FoodSubcategory))(Function(ID) FoodSubcategory.GetFoodSubcategories(ID))
            ' A clinic's holidays are kept under the clinic's ID.
            AddLoader(Of List(Of Holiday))(Function(ID) AppointmentModule.GetAllClinicHolidays(ID))
        End Sub

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sets how records (or, for T = List(Of X), lists) of type T are read by ID.
        ''' </summary>
        Friend Shared Sub AddLoader(Of T)(Loader As Func(Of Integer, T))
            s_Loaders(GetType(T)) = Function(ID) Loader(ID)
        End Sub

        Public Shared Function Retrieve(Of T)(ID As Integer) As T
            Return DirectCast(Fetch(GetType(T), ID), T)
        End Function

        Public Shared Function RetrieveList(Of T)(ID As Integer) As List(Of T)
            Return DirectCast(Fetch(GetType(List(Of T)), ID), List(Of T))
        End Function

        ''' <summary>
        ''' The record of ID in the list kept under ListID; Nothing when the list lacks it.
        ''' </summary>
        Public Shared Function RetrieveFromList(Of T As ModelBase)(ListID As Integer, ID As Integer) As T
            Dim Items = RetrieveList(Of T)(ListID)
            Return If(Items Is Nothing, Nothing, Items.FirstOrDefault(Function(_I) _I.ID = ID))
        End Function

        ''' <summary>
        ''' Evicts the entry of ID kept for Item's type (Item is a record or a Type).
        ''' </summary>
        Public Shared Sub Remove(Item As Object, ID As Integer)
            Dim ItemType = If(TypeOf Item Is Type, DirectCast(Item, Type), Item.GetType())
            s_Items.TryRemove(Tuple.Create(ItemType, ID), Nothing)
        End Sub

        ''' <summary>Evicts the record (kept under its own ID).</summary>
        Public Shared Sub Remove(Item As ModelBase)
            Remove(Item, Item.ID)
        End Sub

        Private Shared Function Fetch(ItemType As Type, ID As Integer) As Object
            Dim Key = Tuple.Create(ItemType, ID)
            Dim Value As Object = Nothing
            If s_Items.TryGetValue(Key, Value) Then Return Value
            Dim Loader As Func(Of Integer, Object) = Nothing
            If Not s_Loaders.TryGetValue(ItemType, Loader) Then Throw New InvalidOperationException("The cache has no loader for " & ItemType.Name & ".")
            Value = Loader(ID)
            If Value IsNot Nothing Then s_Items(Key) = Value
            Return Value
        End Function
    End Class
End Namespace
