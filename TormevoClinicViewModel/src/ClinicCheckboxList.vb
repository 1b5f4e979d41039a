''' <summary>
''' Pairs a local agency or clinic location with a checked flag for use in checkbox lists. Each
''' Checked setter stores the value, raises a property change for "Checked", then raises
''' IsCheckedChanged. The agency version also exposes notifying IsExpanded and HasSelectedClinics
''' flags.
''' </summary>
Public Class LocalAgencyCheckboxList
    Inherits LocalAgencyLocation

    Private m_IsExpanded As Boolean
    Public Property IsExpanded() As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
        End Set
    End Property

    Private m_HasSelectedClinics As Boolean
    Public Property HasSelectedClinics() As Boolean
        Get
            Return m_HasSelectedClinics
        End Get
        Set(ByVal value As Boolean)
            m_HasSelectedClinics = value
            RaisePropertyChanged("HasSelectedClinics")
        End Set
    End Property

    Private m_IsChecked As Boolean
    Public Event IsCheckedChanged()

    ''' <summary>
    ''' The initial checked state goes straight into the field, so no change events fire;
    ''' PageIsDirty is still set.
    ''' </summary>
    Public Sub New(ByVal _IsChecked As Boolean, ByVal LocalAgency As LocalAgencyVM)
        MyBase.New(LocalAgency)
        m_IsChecked = _IsChecked
        PageIsDirty = True
    End Sub

    Public Property Checked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            m_IsChecked = value
            RaisePropertyChanged("Checked")
            PageIsDirty = True
            ' This fires after PageIsDirty is set, so handlers see the page already marked dirty.
            RaiseEvent IsCheckedChanged()
        End Set
    End Property
End Class

Public Class ClinicCheckboxList
    Inherits ClinicLocation

    Private m_IsChecked As Boolean
    Public Event IsCheckedChanged()

    ''' <summary>
    ''' As with the agency constructor, no change events fire here.
    ''' </summary>
    Public Sub New(ByVal _IsChecked As Boolean, ByVal Clinic As ClinicVM)
        MyBase.New(Clinic)
        m_IsChecked = _IsChecked
        PageIsDirty = True
    End Sub

    Public Property Checked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            ' The events fire on every assignment, even when the value is unchanged.
            m_IsChecked = value
            RaisePropertyChanged("Checked")
            RaiseEvent IsCheckedChanged()
        End Set
    End Property
End Class
