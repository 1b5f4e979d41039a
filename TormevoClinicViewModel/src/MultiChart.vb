' A chart control that builds one LineSeries for each item of a bound SeriesSource. Each change to
' SeriesSource clears Series and then calls CreateSeries for every item. CreateSeries takes a
' template from SeriesTemplateSelector first and from SeriesTemplate otherwise, loads it, sets the
' item as the series' DataContext and applies the item's colour to its data points. The
' constructor subscribes to SeriesSourceUpdatedEvent, so a published collection of ReportResults
' replaces SeriesSource and starts a full rebuild. The template change handlers do nothing, so the
' templates must be set before SeriesSource; existing series are not rebuilt when a template
' changes.
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Collections.ObjectModel
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows
Imports System.Windows.Controls

Public Class MultiChart
    Inherits System.Windows.Controls.DataVisualization.Charting.Chart

''' <summary>
''' Registered as SeriesSource with a default of Nothing. Every change, including one from a
''' binding, reaches OnSeriesSourceChanged. Shadows hides any inherited member of the same name.
''' </summary>
Public Shared Shadows ReadOnly SeriesSourceProperty As DependencyProperty =
        DependencyProperty.Register("SeriesSource", GetType(IEnumerable), GetType(MultiChart),
            new PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnSeriesSourceChanged)))

Public Shared ReadOnly SeriesTemplateProperty As DependencyProperty =
        DependencyProperty.Register("SeriesTemplate", GetType(DataTemplate), GetType(MultiChart),
            new PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnSeriesTemplateChanged)))

Public Shared ReadOnly SeriesTemplateSelectorProperty As DependencyProperty =
        DependencyProperty.Register("SeriesTemplateSelector", GetType(DataTemplateSelector), GetType(MultiChart),
            new PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf OnSeriesTemplateSelectorChanged)))

Public Shadows Property SeriesSource As IEnumerable
        Get
            Return GetValue(SeriesSourceProperty)
        End Get
        Set(value As IEnumerable)
            SetValue(SeriesSourceProperty, value)
        End Set
    End Property

Public Shared Sub OnSeriesSourceChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
    Dim c As IEnumerable = e.OldValue
    Dim v As IEnumerable = e.NewValue
    ' Passes the change from the shared callback to the instance that owns the property.
    DirectCast(d, MultiChart).OnSeriesSourceChanged(c, v)
End Sub

Private Sub OnSeriesSourceChanged(OldValue As IEnumerable, NewValue As IEnumerable)

    ' Removes all series, including any added by other means, and rebuilds from the new value in
    ' its order. The old value is ignored.
    Series.Clear()

    If NewValue IsNot Nothing Then
        For Each o In NewValue
            CreateSeries(o)
        Next
    End If

End Sub

    Public Property SeriesTemplate As DataTemplate
        Get
            Return GetValue(SeriesTemplateProperty)
        End Get
        Set(value As DataTemplate)
            SetValue(SeriesTemplateProperty, value)
        End Set
    End Property

    Public Shared Sub OnSeriesTemplateChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, MultiChart).OnSeriesTemplateChanged(e)
    End Sub

    Private Sub OnSeriesTemplateChanged(ByVal e As DependencyPropertyChangedEventArgs)

    End Sub

    Public Property SeriesTemplateSelector As DataTemplateSelector
        Get
            Return GetValue(SeriesTemplateSelectorProperty)
        End Get
        Set(value As DataTemplateSelector)
            SetValue(SeriesTemplateSelectorProperty, value)
        End Set
    End Property

    Public Shared Sub OnSeriesTemplateSelectorChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, MultiChart).OnSeriesTemplateSelectorChanged(e)
    End Sub

    Private Sub OnSeriesTemplateSelectorChanged(ByVal e As DependencyPropertyChangedEventArgs)

    End Sub

#Region "Constructor"

    Public Sub New()
        MyBase.new

        ' Starts with an empty collection, so the chart has zero series until a real source
        ' arrives. This assignment already runs the change callback.
        SeriesSource = New ObservableCollection(Of IEnumerable)

        ' UIThread delivery makes the handler run on the UI dispatcher, which setting a dependency
        ' property requires.
        EventAggregatorservice.EventService.GetEvent(Of SeriesSourceUpdatedEvent).Subscribe(AddressOf CollectionChangedEvent, ThreadOption.UIThread)
    End Sub

    Sub CollectionChangedEvent(Results As ObservableCollection(Of Clinic.ViewModel.ReportResults))
        ' Replacing the collection rebuilds every series. Publishing the same collection instance
        ' again does not, because the dependency property raises no change when the new value
        ' equals the old one.
        Me.SeriesSource = Results
    End Sub

    ''' <summary>
    ''' Maps collection changes onto Series positions. This only lines up while every source item
    ''' has produced a series, because CreateSeries skips items it cannot template.
    ''' </summary>
    Sub sourceCollectionChanged_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                If (Not e.NewItems Is Nothing) Then

                    For i = 0 To e.NewItems.Count - 1
                        ' Items are inserted where they landed in the source. Two items added at
                        ' index 3 become series 3 and 4.
                        CreateSeries(e.NewItems(i), e.NewStartingIndex + i)

                    Next

                End If
            Case Specialized.NotifyCollectionChangedAction.Remove

                If (Not e.OldItems Is Nothing) Then
                    Dim c = e.OldItems.Count
                    ' Walks backward so each removal leaves the positions still to be removed
                    ' unchanged. Removing two items from index 1 removes Series(2) and then
                    ' Series(1).
                    For i = c - 1 To 0 Step -1
                        Series.RemoveAt(i + e.OldStartingIndex)
                    Next

                End If

            Case Specialized.NotifyCollectionChangedAction.Replace

                Throw New NotImplementedException("Not implemented in multichart.")

            Case Specialized.NotifyCollectionChangedAction.Reset
                ' Rebuilds from whatever SeriesSource holds now.
                Series.Clear()

                If Not SeriesSource Is Nothing Then
                    For Each i In SeriesSource
                        CreateSeries(i)
                    Next
                End If

        End Select

    End Sub

    Private Sub CreateSeries(ByVal item As Object)
        ' Appends the new series at the end.
        CreateSeries(item, Series.Count)
    End Sub

    Private Sub CreateSeries(ByVal item As Object, ByVal index As Integer)
        Dim st As DataTemplate = Nothing
        ' The selector wins. SeriesTemplate is used only when there is no selector or it returns
        ' Nothing. With neither, the item gets no series.
        If Not SeriesTemplateSelector Is Nothing Then st = SeriesTemplateSelector.SelectTemplate(item, Me)
        If st Is Nothing AndAlso Not SeriesTemplate Is Nothing Then st = SeriesTemplate
        If Not st Is Nothing Then
            ' LoadContent creates a new instance on each call, so every item gets its own series.
            ' A template whose root is not a LineSeries is skipped.
            Dim ls As LineSeries = TryCast(st.LoadContent, LineSeries)
            If Not ls Is Nothing Then
                ls.DataContext = item
                ' A runtime conversion, so an item that is not ReportResults throws
                ' InvalidCastException here.
                Dim ValueObject As ReportResults = item

                'If a color was passed with the result. Set the color
                If Not IsNothing(ValueObject.Color) Then
                    'Trying to change the color of the data points.
                    If Not ls.DataPointStyle Is Nothing Then

                        ' When the template already supplies a DataPointStyle, a Background setter
                        ' is added to it.
                        Dim st2 As New Setter(Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(ValueObject.Color))
                        ls.DataPointStyle.Setters.Add(st2)
                    Else
                        ls.DataPointStyle = GetSeriesStyle(ValueObject.Color)

                    End If

                End If


                ' The index must be between zero and Series.Count.
                Me.Series.Insert(index, ls)
            End If
        End If
    End Sub

''' <summary>
''' Builds a style aimed at DataPoint whose only setter paints the Background with a solid brush of
''' the given colour.
''' </summary>
Private Function GetSeriesStyle(SeriesColor As System.Windows.Media.Color) As Style

    Dim DataPointTypeStyle As New Style(GetType(DataPoint))

    Dim st2 As New Setter(Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(SeriesColor))
    DataPointTypeStyle.Setters.Add(st2)

    Return DataPointTypeStyle

End Function


#End Region

End Class
