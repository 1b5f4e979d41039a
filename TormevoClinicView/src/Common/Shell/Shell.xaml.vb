Imports VM = Tormevo.Clinic.ViewModel

' How the shell finds the view of a destination, and of a popup (the form every view of Tormevo.Clinic.View follows):
'
' Destinations. A navigation event (NavigateEvent, which NavigationManager.RecordPage publishes for every
' navigation manager, and the vendor and participant-folder navigate events) carries a NavigationPayload whose
' Destination is a view name ("LoginView", "SelectClinicView", "ClinicDashboard": NavPage.View). Its view is the
' loose XAML UserControl  Views/<Destination>.xaml  of this project: no x:Class and no code-behind, compiled as a
' Page (the SDK's default for *.xaml) and loaded with
'     Application.LoadComponent(New Uri("/Tormevo.Clinic.View;component/Views/<Destination>.xaml", UriKind.Relative))
' The view's DataContext is the payload's DataContext. When the payload carries none, it is the view model the
' name stands for: the NavPage whose View is the destination names it (NavPage.ViewModel, a class of
' Tormevo.Clinic.ViewModel), created as the view models create a page's view model
' (ReferanceItems.NavPage.NewViewModel: its public parameterless constructor). A destination with no view yet
' shows the string resource Shell.NoView with its name.
'
' Popups. A popup view model (one with ShowPopup) is shown where its parent shows it: the shell's own popups here
' (Shell.HighRisk, ...), a page's popups in the page's view, as
'     <Popup IsOpen="{Binding <PopupProperty>.ShowPopup, Mode=OneWay}"> <ContentControl Content="{Binding <PopupProperty>}"/> </Popup>
' and its view is a DataTemplate with DataType="{x:Type vm:<PopupViewModelType>}" in Views/PopupTemplates.xaml,
' which this page merges (so every view inside the shell finds it). The message box of the current page
' (ViewModelBase.MessageBoxVM) is shown by the shell for every page.
'
' Views stay plain: fields, lists, grids and buttons bound to the view model's properties and commands, the
' converters of Resources/Styles/TemplatesAndStyles/ValueConverters.xaml, the brushes of the colour scheme and the
' texts of the string set.

''' <summary>
''' The shell page: shows the view of each destination the navigation events name, with the payload's
''' DataContext. Its own DataContext is TormevoClinicViewModel's Shell (set in Shell.xaml).
''' </summary>
Partial Public Class ShellPage
    Inherits Page

    Private Const ViewsFolder As String = "/Tormevo.Clinic.View;component/Views/"

    ''' <summary>
    ''' The dictionaries the views look up from the application: colours, texts and converters. They are
    ''' among the dictionaries TemplateHelper merges when the user changes them, so they stay after a change.
    ''' </summary>
    Private Shared ReadOnly ApplicationDictionaries As String() = {
        "/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/DefaultColorScheme.xaml",
        "/Tormevo.Clinic.View;component/Resources/Styles/StringSets/StringResourcesEnglish.xaml",
        "/Tormevo.Clinic.View;component/Resources/Styles/TemplatesAndStyles/ValueConverters.xaml"}

    Public Sub New()
        MergeApplicationDictionaries()
        InitializeComponent()

        With VM.EventAggregatorservice.EventService
            .GetEvent(Of VM.Events.NavigateEvent)().Subscribe(AddressOf OnNavigate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
            .GetEvent(Of VM.Events.Vendor.VendorNavigateEvent)().Subscribe(AddressOf OnNavigate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
            .GetEvent(Of VM.Events.ParticipantServices.ParticipantFolderNavigateEvent)().Subscribe(AddressOf OnNavigate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
        End With

        AddHandler Loaded, AddressOf OnLoaded
        AddHandler ShellViewModel.FloatingWindows.CollectionChanged, AddressOf OnFloatingWindowsChanged
    End Sub

    ''' <summary>TormevoClinicViewModel's Shell, this page's DataContext.</summary>
    Private ReadOnly Property ShellViewModel As VM.Shell
        Get
            Return DirectCast(DataContext, VM.Shell)
        End Get
    End Property

    ''' <summary>
    ''' The start-up view model asks for the login view before MainWindow loads this page; a page that has
    ''' shown nothing yet starts there (or at the destination the shell last navigated to).
    ''' </summary>
    Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
        If ContentHost.Content IsNot Nothing Then Return
        Dim Start As VM.NavigationPayload = VM.Shell.CurrentPayLoad
        If Start Is Nothing Then
            ' A login view model that signed the user in (single sign-on) has navigated on itself.
            Dim Login As New VM.LoginVM()
            If Tormevo.Model.AppUser.LoggedInUser IsNot Nothing Then Return
            Start = New VM.NavigationPayload With {.Destination = "LoginView", .DataContext = Login}
        End If
        VM.EventAggregatorservice.EventService.GetEvent(Of VM.Events.NavigateEvent)().Publish(Start)
    End Sub

    Private Sub OnNavigate(Payload As VM.NavigationPayload)
        If Payload Is Nothing OrElse String.IsNullOrEmpty(Payload.Destination) Then Return

        Dim DataContext As Object = Payload.DataContext
        If DataContext Is Nothing Then
            DataContext = CreateViewModel(Payload.Destination)
            ' The shell's payload names the page's view model from now on (Shell.ContentViewModel: Save, help).
            Payload.DataContext = DataContext
        End If

        Dim View As FrameworkElement = FindView(Payload.Destination)
        If View Is Nothing Then
            View = New TextBlock With {.Text = String.Format(CStr(TryFindResource("Shell.NoView")), Payload.Destination), .Margin = New Thickness(12)}
        End If

        ContentHost.DataContext = DataContext
        View.DataContext = DataContext
        ContentHost.Content = View
    End Sub

    ''' <summary>
    ''' Shell.FloatingWindows (NavigationManagerFloatingWindowEvent): each is a window beside the shell showing the view
    ''' of its ViewName with its DataContext; closing it closes the floating window (NavigationManagerFloatingWindowCloseEvent).
    ''' </summary>
    Private ReadOnly m_FloatingWindows As New Dictionary(Of VM.FloatingWindowWrapper, Window)

    Private Sub OnFloatingWindowsChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        For Each Wrapper In m_FloatingWindows.Keys.Where(Function(_W) Not ShellViewModel.FloatingWindows.Contains(_W)).ToList()
            Dim Closing As Window = m_FloatingWindows(Wrapper)
            m_FloatingWindows.Remove(Wrapper)
            Closing.Close()
        Next
        For Each Wrapper In ShellViewModel.FloatingWindows.Where(Function(_W) Not m_FloatingWindows.ContainsKey(_W)).ToList()
            Dim Floating As New Window With {.Title = Wrapper.Key, .Owner = Window.GetWindow(Me), .ShowInTaskbar = False}
            If Wrapper.Width > 0 Then Floating.Width = Wrapper.Width
            If Wrapper.Height > 0 Then Floating.Height = Wrapper.Height
            Dim Shown As VM.FloatingWindowWrapper = Wrapper
            ShowFloatingWindowView(Floating, Shown)
            AddHandler Shown.FloatingWindowViewAndDataContextChangedEvent, Sub(_W) ShowFloatingWindowView(Floating, _W)
            AddHandler Floating.Closed, Sub()
                                            If m_FloatingWindows.Remove(Shown) Then
                                                VM.EventAggregatorservice.EventService.GetEvent(Of VM.Events.NavigationManagerFloatingWindowCloseEvent)().Publish(Shown.Key)
                                            End If
                                        End Sub
            m_FloatingWindows.Add(Wrapper, Floating)
            Floating.Show()
        Next
    End Sub

    Private Shared Sub ShowFloatingWindowView(Floating As Window, Wrapper As VM.FloatingWindowWrapper)
        Dim View As FrameworkElement = If(String.IsNullOrEmpty(Wrapper.ViewName), Nothing, FindView(Wrapper.ViewName))
        If View Is Nothing Then View = New TextBlock With {.Text = String.Format(CStr(Floating.TryFindResource("Shell.NoView")), Wrapper.ViewName), .Margin = New Thickness(12)}
        View.DataContext = Wrapper.DataContext
        Floating.Content = View
    End Sub

    ''' <summary>
    ''' The view of a destination: Views/&lt;Destination&gt;.xaml of this assembly, or Nothing when it has none.
    ''' </summary>
    Public Shared Function FindView(Destination As String) As FrameworkElement
        Try
            Return DirectCast(Application.LoadComponent(New Uri(ViewsFolder & Destination & ".xaml", UriKind.Relative)), FrameworkElement)
        Catch ex As IO.IOException
            ' No such resource in the assembly: the view is not written yet.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The view model a destination's name stands for (NavPage.ViewModel of the page whose View it is), new;
    ''' Nothing when no page of that view names one.
    ''' </summary>
    Public Shared Function CreateViewModel(Destination As String) As VM.ViewModelBase
        Dim Page As Tormevo.Model.NavPage = VM.NavigationManager.NavPageIDDictionary.Values.FirstOrDefault(Function(_P) _P.View = Destination AndAlso Not String.IsNullOrEmpty(_P.ViewModel))
        If Page Is Nothing Then Return Nothing
        Return New VM.ReferanceItems.NavPage(Page).NewViewModel()
    End Function

    Private Shared Sub MergeApplicationDictionaries()
        Dim App = Application.Current
        ' Merged once; TemplateHelper replaces the application's dictionaries as a whole when the user changes them.
        If App Is Nothing OrElse App.Resources.MergedDictionaries.Count > 0 Then Return
        For Each Path In ApplicationDictionaries
            App.Resources.MergedDictionaries.Add(New ResourceDictionary With {.Source = New Uri(Path, UriKind.Relative)})
        Next
    End Sub

End Class
