Imports System.Windows.Input
Imports Tormevo.Model


''' <summary>
''' Family search page. It wraps a FamilySearch view model and adds mailing-label printing for
''' the families in its current results.
''' </summary>
Public Class WicSearch
    Inherits ViewModelBase

#Region " Constructor & Disposer "

    Public Sub New()
        MyBase.New()
        HelpLink = Help.Family_Search
        m_FamilySearch = New FamilySearch(False, False, Nothing)


        ' Let the family search know that the "online applicant only" button should be shown
        m_FamilySearch.IsOnlineApplicantOnlyFilterAvailable = True

        ' Let the family search know to show the cancel button
        m_FamilySearch.ShowCancel = True

        ' Validation runs on every search click, so the summary always reflects the latest
        ' input.
        AddHandler m_FamilySearch.OnSearchClicked, AddressOf SearchClicked

        ' turn on the listener for error changes
        Me.ListenforErrorChanges = True


        ' Removing before adding keeps a single subscription of this handler on
        ' m_FamilySearch.
        RemoveHandler m_FamilySearch.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress
        AddHandler m_FamilySearch.PrintMailingLabelButtonClicked, AddressOf OnPrintMailingAddress

    End Sub
#End Region

#Region " Properties "

    Private m_FamilySearch As FamilySearch
    Public Property FamilySearchVM As FamilySearch
        Get
            Return m_FamilySearch
        End Get

        Set
            m_FamilySearch = Value
            RaisePropertyChanged("FamilySearchVM")
        End Set
    End Property

    ''' <summary>
    ''' Errors from this view model and the search view model are merged, so one summary shows
    ''' both.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Check errors from both the ViewModel and the FamilySearch ViewModel
            Dim messages = MyBase.ValidationErrors
            messages = messages.Concat(FamilySearchVM.ValidationErrors)
            Return messages
        End Get
    End Property

#Region " Commands "

    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Dim action As New Action(Of Object)(AddressOf OnPageLoad)
            Return New RelayCommand(action)
        End Get
    End Property

    ''' <summary>
    ''' The getter always returns False, and the setter ignores the incoming value and stores
    ''' False.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Do not allow the page to be in read only mode
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

#End Region

#Region " Mailing address "

    Private m_PrintLabelsPopup As PrintLabels

    Public Property PrintLabels() As PrintLabels

        Get
            Return m_PrintLabelsPopup
        End Get

        Set(ByVal value As PrintLabels)

            m_PrintLabelsPopup = value

            RaisePropertyChanged("PrintLabels")

        End Set

    End Property

#End Region

#End Region

#Region " overridden methods "

    Public Overrides Sub CheckPreSaveValidation()

        Me.ClearAllValidationErrors()

        ' check validation of the search form
        Me.FamilySearchVM.CheckPreSaveValidation()

    End Sub
#End Region

#Region " Private Methods "

    Private Sub SearchClicked()

        ' check validation errors
        CheckPreSaveValidation()

        'hide or show validation summary control
        If IsValid AndAlso Me.FamilySearchVM.IsValid Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub OnPageLoad(e As Object)

        ' SET search visibility properties
        ' Let the family search know if it should show the 
        ' "include inactive records" checkbox. 
        m_FamilySearch.IsShowActiveOnlyFilterAvailable = SystemConfiguration.Current.ShowActiveRecords

        ' Run a search if there are results already imported
        ' this is to display results if we are reopening the same search 
        ' (same scenario as a page reload)
        If m_FamilySearch.SearchResults IsNot Nothing AndAlso
           m_FamilySearch.SearchResults.Count > 0 Then
            m_FamilySearch.SearchCommand.Execute(Nothing)
        End If

    End Sub

    Private Sub OnPrintMailingAddress(param As Object)
        ' DirectCast throws if the parameter is not an Address.
        Dim address As Address = DirectCast(param, Address)
        ' Labels are built only when the passed address has no first street line. Otherwise
        ' the click does nothing.
        If address.StreetAddress1 Is Nothing Or String.IsNullOrEmpty(address.StreetAddress1) Then
            Dim labels As New List(Of MailingLabel)
            If FamilySearchVM.SearchResults IsNot Nothing Then
                Dim searchResultsFamilyList As List(Of Integer) = (From _SR As FamilySearch_Result In FamilySearchVM.SearchResults
                                                                   Select _SR.FamilyID).ToList
                ' All current result families are loaded in one call, by their IDs.
                Dim familiesFromDataSrvice As List(Of Family) = DataServicesFactory.GetFamilyDataservice.GetMultipleFamilies(searchResultsFamilyList)
                ' Get the correct address for each family.
                ' Either the family’s physical address or the family’s mailing address depending on the value of the IsMailingAddressDifferent property. 
                For Each f As Family In familiesFromDataSrvice
                    Try
                        With f
                            ' The mailing address is used only when the flag is set and the
                            ' address exists. Otherwise the physical address is used. A family
                            ' with neither gets no label, and ParentGuardian1 supplies the
                            ' contact names in both cases.
                            If .IsMailingAddressDifferent AndAlso .MailingAddress IsNot Nothing Then
                                labels.Add(New MailingLabel() With {.MailingAddress = .MailingAddress, .Name = String.Empty, .ContactLastName = .ParentGuardian1.LastName, .ContactFirstName = .ParentGuardian1.FirstName, .ContactTitle = String.Empty})
                            ElseIf .PhysicalAddress IsNot Nothing Then
                                labels.Add(New MailingLabel() With {.MailingAddress = .PhysicalAddress, .Name = String.Empty, .ContactLastName = .ParentGuardian1.LastName, .ContactFirstName = .ParentGuardian1.FirstName, .ContactTitle = String.Empty})
                            End If
                        End With
                    Catch ex As Exception
                        ' Any exception here ends the loop, so no popup is shown and no labels
                        ' are printed.
                        Throw ex
                    End Try
                Next
                ' Each click replaces the previous popup with a new one and attaches the
                ' completion handler to the new instance.
                Me.PrintLabels = New PrintLabels(labels, Me)
                Me.PrintLabels.ShowPopup = True
                AddHandler Me.PrintLabels.PrintButtonPressed, AddressOf OnPrintLabelsPopupClosed

            Else
                ' With no search results, a failure message is posted instead of opening the
                ' popup.
                PostStatusMessage(StringTable.PrintLabels.InformationalMessages.PrintLabelsFailure)
            End If
        End If
    End Sub

    Private Sub OnPrintLabelsPopupClosed()
        PostStatusMessage("Mailing Label Print/Export Complete")
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Because this is Shadows, it runs only when called through a WicSearch reference, not
    ''' through ViewModelBase.
    ''' </summary>
    Public Shadows Sub Unload()
        'Unset the search results
        FamilySearchVM.IsSearchResultsVisible = False
        MyBase.Unload()
    End Sub

#End Region

End Class
