''' <summary>
''' Moves the selected items of one list to another, for the pages that keep a choice as two lists (available and
''' chosen: AssociateTrainingTypeMaintenance's training types, CaseInvestigation's investigators). A button sets
''' ListTransferHelper.From and .To to the two ListBoxes; its click moves From's selected items out of From's
''' ItemsSource into To's (both IList, e.g. the view model's ObservableCollections), before the button's Command runs.
''' </summary>
Public NotInheritable Class ListTransferHelper

    Private Sub New()
    End Sub

    Public Shared ReadOnly FromProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("From", GetType(ListBox), GetType(ListTransferHelper), New PropertyMetadata(Nothing, AddressOf OnListChanged))

    Public Shared ReadOnly ToProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("To", GetType(ListBox), GetType(ListTransferHelper), New PropertyMetadata(Nothing, AddressOf OnListChanged))

    Public Shared Function GetFrom(Element As DependencyObject) As ListBox
        Return DirectCast(Element.GetValue(FromProperty), ListBox)
    End Function

    Public Shared Sub SetFrom(Element As DependencyObject, Value As ListBox)
        Element.SetValue(FromProperty, Value)
    End Sub

    Public Shared Function GetTo(Element As DependencyObject) As ListBox
        Return DirectCast(Element.GetValue(ToProperty), ListBox)
    End Function

    Public Shared Sub SetTo(Element As DependencyObject, Value As ListBox)
        Element.SetValue(ToProperty, Value)
    End Sub

    Private Shared Sub OnListChanged(Sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Button = TryCast(Sender, ButtonBase)
        If Button Is Nothing Then Return
        RemoveHandler Button.Click, AddressOf OnClick
        AddHandler Button.Click, AddressOf OnClick
    End Sub

    Private Shared Sub OnClick(Sender As Object, e As RoutedEventArgs)
        Dim Button = DirectCast(Sender, DependencyObject)
        Dim FromList = GetFrom(Button), ToList = GetTo(Button)
        If FromList Is Nothing OrElse ToList Is Nothing Then Return
        Dim Source = TryCast(FromList.ItemsSource, IList), Target = TryCast(ToList.ItemsSource, IList)
        If Source Is Nothing OrElse Target Is Nothing Then Return
        For Each Item In FromList.SelectedItems.Cast(Of Object)().ToList()
            Source.Remove(Item)
            Target.Add(Item)
        Next
    End Sub

End Class
