' Presents one alert, either a vendor alert or a family alert, as a bindable view model. Whichever
' constructor runs stores its model and calls Initialize, which caches the title, text, creator
' and creation date and works out an Active/Inactive status once. Dates and the dismissed flag
' instead pass straight through to the wrapped model, using the family alert whenever it is set
' and otherwise the vendor alert.
Imports Tormevo.Model

Public Class Alert
    Inherits ViewModelBase
    Private m_ActiveStatus As String
    Public ReadOnly Property ActiveStatus As String
        Get
            Return m_ActiveStatus
        End Get
    End Property

    Private m_IsDismissed As Boolean
    ''' <summary>
    ''' Reads and writes the family alert when one is held, else the vendor alert, so one of the two
    ''' must be set. Changing it notifies bindings but does not recompute ActiveStatus, which keeps
    ''' its constructor-time value.
    ''' </summary>
    Public Property IsDismissed As Boolean
        Get
            If (m_FamilyAlert IsNot Nothing) Then
                Return m_FamilyAlert.IsDismissed
            Else
                Return m_VendorAlert.IsDismissed
            End If
        End Get
        Set(value As Boolean)
            If m_FamilyAlert IsNot Nothing Then
                m_FamilyAlert.IsDismissed = value
            Else
                m_VendorAlert.IsDismissed = value
            End If
            RaisePropertyChanged("IsDismissed")
        End Set
    End Property

    ''' <summary>
    ''' Each constructor sets one model before Initialize, because Initialize fills the cached
    ''' values from whichever field is non-null.
    ''' </summary>
    Public Sub New(ByVal alertVendor As AlertVendor)
        m_VendorAlert = alertVendor
        Initialize()
    End Sub

    Public Sub New(ByVal AlertFamily As AlertFamily)
        m_FamilyAlert = AlertFamily
        Initialize()
    End Sub

    Private m_FamilyAlert As AlertFamily
    ''' <summary>
    ''' Replacing the model here does not rerun Initialize, so title, text, status and creator still
    ''' describe the alert given to the constructor.
    ''' </summary>
    Public Property FamilyAlert As AlertFamily
        Get
            Return m_FamilyAlert
        End Get
        Set(ByVal value As AlertFamily)
            m_FamilyAlert = value
        End Set
    End Property

    Private m_VendorAlert As AlertVendor
    ''' <summary>
    ''' As with FamilyAlert, assigning a new vendor alert leaves the cached values from construction
    ''' unchanged.
    ''' </summary>
    Public Property VendorAlert As AlertVendor
        Get
            Return m_VendorAlert
        End Get
        Set(ByVal value As AlertVendor)
            m_VendorAlert = value
        End Set
    End Property

    Private m_AlertTitle As String
    Public ReadOnly Property AlertTitle As String
        Get
            Return m_AlertTitle
        End Get
    End Property

    Private m_AlertText As String
    Public ReadOnly Property AlertText As String
        Get
            Return m_AlertText
        End Get
    End Property

    ''' <summary>
    ''' Prefers the family alert like the other pass-through properties; unlike IsDismissed, setting
    ''' it raises no change notification.
    ''' </summary>
    Public Property StartDate As DateTime
        Get
            If m_FamilyAlert IsNot Nothing Then
                Return m_FamilyAlert.StartDate
            Else
                Return m_VendorAlert.StartDate
            End If
        End Get
        Set(value As DateTime)
            If m_FamilyAlert IsNot Nothing Then
                m_FamilyAlert.StartDate = value
            Else
                m_VendorAlert.StartDate = value
            End If
        End Set
    End Property

    Public Property EndDate As DateTime?
        Get
            If m_FamilyAlert IsNot Nothing Then
                Return m_FamilyAlert.EndDate
            Else
                Return m_VendorAlert.EndDate
            End If
        End Get
        Set(value As DateTime?)
            If m_FamilyAlert IsNot Nothing Then
                m_FamilyAlert.EndDate = value
            Else
                m_VendorAlert.EndDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only when Initialize found the alert active.
    ''' </summary>
    Public ReadOnly Property ShowDeleteButton As Boolean
        Get
            If ActiveStatus = AlertActiveStatus.Active.ToString Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Gives a name only for family alerts with an individual ID above zero; vendor alerts and
    ''' family alerts with a missing or zero ID yield an empty string. When no current family is
    ''' loaded the result stays "Family".
    ''' </summary>
    Public ReadOnly Property ParticipantName As String
        Get
            If m_FamilyAlert IsNot Nothing Then
                If m_FamilyAlert.IndividualID IsNot Nothing AndAlso m_FamilyAlert.IndividualID.Value > 0 Then
                    Dim fullName As String = "Family"
                    If ParticipantServicesNavigationManager.Current.CurrentFamily IsNot Nothing Then
                        ' SingleOrDefault gives Nothing when no individual matches, which leads to
                        ' the lookup below, and throws if two individuals share the ID.
                        Dim foundIndividual As Individual = ParticipantServicesNavigationManager.Current.CurrentFamily.AllIndividuals.SingleOrDefault(Function(_I) _I.ID = m_FamilyAlert.IndividualID.Value)
                        If foundIndividual IsNot Nothing Then
                            fullName = foundIndividual.FullName
                        Else
                            ' If for some reason we don't have the individual in the family, let's go grab the name from the database
                            fullName = Individual.GetIndividualFullName(m_FamilyAlert.IndividualID.Value)
                        End If
                    End If
                    Return fullName
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Private m_CreatedBy As String
    Public ReadOnly Property CreatedBy As String
        Get
            Return m_CreatedBy
        End Get
    End Property

    Private m_CreatedDate As Date
    Public ReadOnly Property CreatedDate As Date
        Get
            Return m_CreatedDate
        End Get
    End Property

    ''' <summary>
    ''' Runs once from a constructor; the vendor branch is checked first, so a vendor alert's values
    ''' win if that field is set.
    ''' </summary>
    Private Sub Initialize()
        If m_VendorAlert IsNot Nothing Then
            If m_VendorAlert.IsActive = True AndAlso m_VendorAlert.IsDismissed = False Then
                m_ActiveStatus = AlertActiveStatus.Active.ToString
            Else
                m_ActiveStatus = AlertActiveStatus.Inactive.ToString
            End If
            m_AlertTitle = m_VendorAlert.Title
            m_AlertText = m_VendorAlert.Text
            m_CreatedBy = m_VendorAlert.CreatedBy
            m_CreatedDate = m_VendorAlert.CreatedDate
        ElseIf m_FamilyAlert IsNot Nothing Then
            ' Active requires the active flag, no dismissal, and today within the date window.
            ' Today is taken at midnight, so a StartDate of yesterday with no EndDate is Active,
            ' an EndDate of yesterday is Inactive, and a StartDate later today counts as not yet
            ' started.
            If m_FamilyAlert.IsActive AndAlso m_FamilyAlert.IsDismissed = False AndAlso
                (m_FamilyAlert.EndDate Is Nothing OrElse m_FamilyAlert.EndDate >= TormevoDate.Today.Date) AndAlso
                    m_FamilyAlert.StartDate <= TormevoDate.Today.Date Then
                m_ActiveStatus = AlertActiveStatus.Active.ToString
            Else
                m_ActiveStatus = AlertActiveStatus.Inactive.ToString
            End If

            ' Title source order: a loaded template with a positive ID, then a loaded system alert
            ' with a positive ID, then the alert's own title.
            If m_FamilyAlert.AlertTemplate IsNot Nothing AndAlso m_FamilyAlert.AlertTemplateID > 0 Then
                m_AlertTitle = m_FamilyAlert.AlertTemplate.Title
            ElseIf m_FamilyAlert.SystemAlert IsNot Nothing AndAlso m_FamilyAlert.SystemAlertID > 0 Then
                m_AlertTitle = m_FamilyAlert.SystemAlert.Title
            Else
                m_AlertTitle = m_FamilyAlert.Title
            End If

            If m_FamilyAlert.AlertTemplate IsNot Nothing AndAlso m_FamilyAlert.AlertTemplateID > 0 Then
                m_AlertText = m_FamilyAlert.AlertTemplate.Text
            ElseIf m_FamilyAlert.SystemAlert IsNot Nothing AndAlso m_FamilyAlert.SystemAlertID > 0 AndAlso m_FamilyAlert.SystemAlertID <> 8 Then
                m_AlertText = m_FamilyAlert.SystemAlert.Text
            Else
                m_AlertText = m_FamilyAlert.Text
            End If

            m_CreatedBy = m_FamilyAlert.CreatedBy
            m_CreatedDate = m_FamilyAlert.CreatedDate
        End If
    End Sub

End Class
