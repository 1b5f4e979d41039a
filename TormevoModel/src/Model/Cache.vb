Namespace Tormevo.Model

    ''' <summary>
    ''' Records and lists the screens read again and again, kept for the session once read from the
    ''' data services. Remove drops a record after it changed, so the next Retrieve reads it anew.
    ''' </summary>
    Public NotInheritable Class Cache

        Private Shared ReadOnly s_Items As New Collections.Concurrent.ConcurrentDictionary(Of Tuple(Of Type, Integer), Object)
        Private Shared ReadOnly s_Lists As New Collections.Concurrent.ConcurrentDictionary(Of Tuple(Of Type, Integer), IList)

        ' How a record of each cached type is read, by its ID (an application by its individual's).
        Private Shared ReadOnly s_Loaders As New Dictionary(Of Type, Func(Of Integer, Object)) From {
            {GetType(Family), Function(id) Family.GetFamily(id)},
            {GetType(Woman), Function(id) Woman.LoadWoman(id)},
            {GetType(Child), Function(id) Child.LoadChild(id)},
            {GetType(Application), Function(id) DataServicesFactory.GetCertificationDataService().GetApplicationByIndividualID(id)}}

        ' How a list of each cached type is read, by the ID it belongs to (0: the whole list).
        Private Shared ReadOnly s_ListLoaders As New Dictionary(Of Type, Func(Of Integer, IList)) From {
            {GetType(NavPage), Function(id) NavPage.GetNavPages().ToList()},
            {GetType(FoodSubcategory), Function(id) FoodSubcategory.GetFoodSubcategories(id)}}

        Private Sub New()
        End Sub

        ''' <summary>The record of that ID; Nothing (and nothing kept) when there is none.</summary>
        Public Shared Function Retrieve(Of T)(ID As Integer) As T
            Dim key = Tuple.Create(GetType(T), ID)
            Dim item As Object = Nothing
            If Not s_Items.TryGetValue(key, item) Then
                item = Loader(s_Loaders, GetType(T)).Invoke(ID)
                If item IsNot Nothing Then s_Items(key) = item
            End If
            Return CType(item, T)
        End Function

        Public Shared Function RetrieveList(Of T)(ID As Integer) As List(Of T)
            Return s_Lists.GetOrAdd(Tuple.Create(GetType(T), ID), Function(key) Loader(s_ListLoaders, GetType(T)).Invoke(ID)).Cast(Of T)().ToList()
        End Function

        ''' <summary>The record of that ID in the list ListID; Nothing when the list has none.</summary>
        Public Shared Function RetrieveFromList(Of T As ModelBase)(ListID As Integer, ID As Integer) As T
            Return RetrieveList(Of T)(ListID).FirstOrDefault(Function(item) item.ID = ID)
        End Function

        Public Shared Sub Remove(Type As Type, ID As Integer)
            s_Items.TryRemove(Tuple.Create(Type, ID), Nothing)
        End Sub

        Public Shared Sub Remove(Value As Object, ID As Integer)
            Remove(Value.GetType(), ID)
        End Sub

        Public Shared Sub Remove(Value As ModelBase)
            Remove(Value.GetType(), Value.ID)
        End Sub

        Private Shared Function Loader(Of TLoader)(Loaders As Dictionary(Of Type, TLoader), Type As Type) As TLoader
            Dim found As TLoader = Nothing
            If Not Loaders.TryGetValue(Type, found) Then Throw New NotSupportedException(Type.Name & " records are not cached.")
            Return found
        End Function

    End Class

End Namespace
