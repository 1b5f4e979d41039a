' Displays one individual's HIS record in a floating window. The constructor fetches the data once
' and picks the first result, the first status and the first entry of each section, storing them
' in private fields. The many read-only properties pass those fields straight through. A status
' other than "00" swaps each section for an empty instance and sets a not-found title, while a
' missing response sets only a connection-failure message. IsSuccess, ShowItems and ShowError
' derive from the stored status code, and CloseCommand closes the window by publishing
' HisWindowKey.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.ViewInterfaces

Public Class HisVM
    Inherits ViewModelBase

#Region "Constants"
    ''' <summary>
    ''' Key published with the floating-window close event; the window must be identified by this
    ''' same key for CloseCommand to close it.
    ''' </summary>
    Public Const HisWindowKey As String = "HisWindow"
    ''' <summary>
    ''' Status ID that marks a found record; IsSuccess, ShowItems and ShowError all compare against
    ''' it.
    ''' </summary>
    Const SuccessCode As String = "00"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' GetHisData is called directly on ind, so ind must not be Nothing.
    ''' </summary>
    Public Sub New(ind As Model.Individual)
        ' The local r is the whole response, while Me.r keeps only its first outresults entry.
        Dim r = ind.GetHisData()
        If r IsNot Nothing Then
            Me.r = r.[return].outresults(0)
            st = Me.r.status(0)
            ' Only a success status reads the sections; each takes index 0 of its array, and
            ' demographics is taken as a single object.
            If st.statusId = SuccessCode Then
                ha = Me.r.homeaddress(0)
                ma = Me.r.mailaddress(0)
                dm = Me.r.demographics
                pa = Me.r.generalphyassess(0)
                sl = Me.r.statelabtstrslts(0)
                ih = Me.r.inhouselabtstrslts(0)
                ' The title reads FirstName and the other name properties, which go through dm, so
                ' it must be set after dm is assigned.
                WindowTitle = $"HIS Information For: {FirstName} {MiddleName} {LastName} {NameSuffix}"
            Else
                ' Empty section objects let the pass-through properties return their defaults
                ' instead of reading an absent result.
                ha = New Model.His.homeaddress()
                ma = New Model.His.mailaddress()
                dm = New Model.His.demographics()
                pa = New Model.His.generalphyassess()
                sl = New Model.His.statelabtstrslts
                ih = New Model.His.inhouselabtstrslts()

                WindowTitle = "HIS Information Not Found."
            End If
            ' Status code and message are set in both branches, so the message shows the service's
            ' text whether or not the record was found.
            StatusCode = st.statusId
            StatusMessage = $"The following message was received while getting HIS information : {st.statusMessage}"
        Else
            StatusMessage = StringTable.Participant.His.HisConnectionFail

        End If

    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' These properties return the stored section fields unchanged, as strings, with no formatting
    ''' or parsing.
    ''' </summary>
    Public ReadOnly Property SSN As String
        Get
            Return dm.ssn
        End Get
    End Property

    Public ReadOnly Property DateOfBirth As String
        Get
            Return dm.dob
        End Get
    End Property

    Public ReadOnly Property PrimaryRace As String
        Get
            Return dm.race
        End Get
    End Property

    Public ReadOnly Property HispanicIndicator As String
        Get
            Return dm.hispanicInd
        End Get
    End Property

    Public ReadOnly Property Gender As String
        Get
            Return dm.gender
        End Get
    End Property

    Public ReadOnly Property PreferredLanguage As String
        Get
            Return dm.prefLanguage
        End Get
    End Property

    Public ReadOnly Property FamilyId As String
        Get
            Return dm.familyId
        End Get
    End Property

    Public ReadOnly Property LastName As String
        Get
            Return dm.LName
        End Get
    End Property

    Public ReadOnly Property FirstName As String
        Get
            Return dm.FName
        End Get
    End Property

    Public ReadOnly Property MiddleName As String
        Get
            Return dm.MInitial
        End Get
    End Property

    Public ReadOnly Property NameSuffix As String
        Get
            Return dm.NSuffix
        End Get
    End Property

    Public ReadOnly Property HomeAddressStreet1 As String
        Get
            Return ha.street1
        End Get
    End Property

    Public ReadOnly Property HomeAddressStreet2 As String
        Get
            Return ha.street2
        End Get
    End Property

    Public ReadOnly Property HomeAddressCity As String
        Get
            Return ha.city
        End Get
    End Property

    Public ReadOnly Property HomeAddressState As String
        Get
            Return ha.state
        End Get
    End Property

    Public ReadOnly Property HomeAddressZip As String
        Get
            Return ha.zipcode
        End Get
    End Property

    Public ReadOnly Property HomeAddressDateCaptured As String
        Get
            Return ha.datecaptured
        End Get
    End Property

    Public ReadOnly Property MailingAddressStreet1 As String
        Get
            Return ma.street1
        End Get
    End Property

    Public ReadOnly Property MailingAddressStreet2 As String
        Get
            Return ma.street2
        End Get
    End Property

    Public ReadOnly Property MailingAddressCity As String
        Get
            Return ma.city
        End Get
    End Property

    Public ReadOnly Property MailingAddressState As String
        Get
            Return ma.state
        End Get
    End Property

    Public ReadOnly Property MailingAddressZip As String
        Get
            Return ma.zipcode
        End Get
    End Property

    Public ReadOnly Property MailingAddressDateCaptured As String
        Get
            Return ma.datecaptured
        End Get
    End Property

    Public ReadOnly Property GeneralPhyAsmtDate As String
        Get
            Return pa.assessmentdate
        End Get
    End Property

    Public ReadOnly Property GeneralPhyAsmtHeight As String
        Get
            Return pa.height
        End Get
    End Property

    Public ReadOnly Property GeneralPhyAsmtWeight As String
        Get
            Return pa.weight
        End Get
    End Property

    Public ReadOnly Property GeneralPhyAsmtDiastolicBP As String
        Get
            Return pa.diastolicbp
        End Get
    End Property

    Public ReadOnly Property GeneralPhyAsmtSystolicBP As String
        Get
            Return pa.systolicp
        End Get
    End Property

    Public ReadOnly Property GeneralPhyAsmtBPAsmtDate As String
        Get
            Return pa.assessmentdatebp
        End Get
    End Property

    Public ReadOnly Property StateLabBloodLead As String
        Get
            Return sl.bloodlead
        End Get
    End Property

    Public ReadOnly Property StateLabBloodLeadCollectionDate As String
        Get
            Return sl.loodleadcollectiondate
        End Get
    End Property

    Public ReadOnly Property InHouseHemoglobin As String
        Get
            Return ih.hemoglobin
        End Get
    End Property

    Public ReadOnly Property InHouseHemoglobinCollectionDate As String
        Get
            Return ih.hemoglobincollectdate
        End Get
    End Property

    Public ReadOnly Property InHouseHematocrit As String
        Get
            Return ih.hematocrit
        End Get
    End Property

    Public ReadOnly Property InHouseHematocritCollectionDate As String
        Get
            Return ih.hematocritcollectdate
        End Get
    End Property

    Public ReadOnly Property InHouseCholesterol As String
        Get
            Return ih.cholesterol
        End Get
    End Property

    Public ReadOnly Property InHouseCholesterolCollectionDate As String
        Get
            Return ih.cholesterolcollectdate
        End Get
    End Property

    Public ReadOnly Property InHouseHba1c As String
        Get
            Return ih.hbalc
        End Get
    End Property

    Public ReadOnly Property InHouseHba1cCollectionDate As String
        Get
            Return ih.hbalccollectdate
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list from the result's appointment array on each read.
    ''' </summary>
    Public ReadOnly Property Appointments As List(Of Model.His.appointmentsxtimes)
        Get
            Return r.appointmentsxtimes.ToList()
        End Get
    End Property

#Region "Status bindings"
    Public ReadOnly Property IsSuccess As Boolean
        Get
            Return StatusCode = SuccessCode
        End Get
    End Property

    ''' <summary>
    ''' Setting the code also notifies IsSuccess, which is derived from it.
    ''' </summary>
    Public Property StatusCode As String
        Get
            Return m_StatusCode
        End Get
        Set(ByVal value As String)
            m_StatusCode = value
            RaisePropertyChanged(NameOf(StatusCode))
            RaisePropertyChanged(NameOf(IsSuccess))
        End Set
    End Property

    Public Property StatusMessage As String
        Get
            Return m_StatusMessage
        End Get
        Set(ByVal value As String)
            m_StatusMessage = value
            RaisePropertyChanged(NameOf(StatusMessage))
        End Set
    End Property

    Public Property WindowTitle As String
        Get
            Return m_WindowTitle
        End Get
        Set(ByVal value As String)
            m_WindowTitle = value
            RaisePropertyChanged(NameOf(WindowTitle))
        End Set
    End Property
#End Region

    ''' <summary>
    ''' ShowError and ShowItems are exact opposites, both computed from m_StatusCode on each read.
    ''' </summary>
    Public ReadOnly Property ShowError As Boolean
        Get
            Return m_StatusCode <> SuccessCode
        End Get
    End Property

    Public ReadOnly Property ShowItems As Boolean
        Get
            Return m_StatusCode = SuccessCode
        End Get
    End Property

#End Region

#Region "Private member variables"
    ''' <summary>
    ''' Sections of the first result, filled once by the constructor; the properties above read them
    ''' directly.
    ''' </summary>
    Private r As Model.His.outResults
    Private ha As Model.His.homeaddress
    Private ma As Model.His.mailaddress
    Private pa As Model.His.generalphyassess
    Private sl As Model.His.statelabtstrslts
    Private ih As Model.His.inhouselabtstrslts
    Private st As Model.His.status
    Private dm As Model.His.demographics

    Private m_StatusCode As String
    Private m_StatusMessage As String
    Private m_WindowTitle As String
    Private m_WindowWidth As String
    Private m_WindowHeight As String
#End Region

#Region "Commands"

    ''' <summary>
    ''' Publishes the close event with HisWindowKey and closes nothing itself; whatever subscribes
    ''' to NavigationManagerFloatingWindowCloseEvent does the closing.
    ''' </summary>
    Private Sub OnClose(ByVal param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerFloatingWindowCloseEvent)().Publish(HisWindowKey)
    End Sub

    ''' <summary>
    ''' A new RelayCommand is created on each read; the parameter passed to OnClose is ignored.
    ''' </summary>
    Public ReadOnly Property CloseCommand As ICommand
        Get
            Dim delegateCommand As New Action(Of Object)(AddressOf OnClose)
            Return New RelayCommand(delegateCommand)
        End Get

    End Property

#End Region

End Class
