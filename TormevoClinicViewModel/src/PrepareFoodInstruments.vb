' Wraps a PrepareFamilyFoodInstruments object as the page view model for issuing food instruments
' to a family. The constructor builds the inner object from the current individual, a shared
' message box view model and a read-only flag from SecurityManager. It then turns any error text
' left in ErrorList into validation errors and subscribes to the inner object's spinner event.
' Changes to PageIsReadOnly are passed down to the inner object, and Unload detaches the handler
' so the page can be loaded again.
Option Strict On
Option Explicit On
Option Infer Off

Imports Tormevo.Model
Imports Tormevo.Framework.Security

Partial Public Class PrepareFoodInstruments
    Inherits ViewModelBase

    Private m_PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments

#Region "Constructors"

    Public Sub New()
        ' Uses the family held by the navigation manager; if that family is Nothing, the inner
        ' object is left unset.
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
    End Sub

    Public Sub New(ByVal Family As Family)

        Me.HelpLink = Help.Issue_Food_Instruments

        If (Not Family Is Nothing) Then
            Dim MsgBoxVM As New MessageBoxVM
            Dim ErrorList As String = String.Empty
            Me.MessageBoxVM = MsgBoxVM

            ' Combines the page's own read-only state with SecurityManager's check for 10027.
            Dim isReadOnly As Boolean = SecurityManager.IsReadOnly(10027, Me.PageIsReadOnly)

            m_PrepareFamilyFoodInstruments = New PrepareFamilyFoodInstruments(Family, ParticipantServicesNavigationManager.Current.CurrentIndividual.ID,
                                                                              isReadOnly, MsgBoxVM, ErrorList)

            If Not ErrorList.IsNullOrEmpty Then
                ' Error text is separated by '#'. For "Bad date#X#" the pieces are "Bad date", "X"
                ' and "". Only pieces longer than five characters become errors, so "X" and the
                ' empty tail are dropped.
                Dim Errors() As String = ErrorList.Split(New Char() {"#"c})
                For Each Err As String In Errors
                    If (Err.Length > 5) Then
                        Me.AddValidationError("PrepareFamilyFoodInstruments", Err, MessageType.Erratum)
                    End If
                Next Err
                Me.ShowValidationErrorSummaryPopup = True
            End If

            m_PrepareFamilyFoodInstruments.NavigateForwardToFarmersMarket = True
            m_PrepareFamilyFoodInstruments.PromptForSignature = True

            AddHandler m_PrepareFamilyFoodInstruments.DisplaySpinner, AddressOf OnDisplaySpinner

        End If
    End Sub

#End Region

    Public Property PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments
        Get
            Return m_PrepareFamilyFoodInstruments
        End Get
        Set(value As PrepareFamilyFoodInstruments)
            m_PrepareFamilyFoodInstruments = value
        End Set
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly") ' Whenever the base property changes, update it in the UI
            If Me.PrepareFamilyFoodInstruments IsNot Nothing Then
                ' Runs the same security check as the constructor against the new value.
                Me.PrepareFamilyFoodInstruments.PageIsReadOnly = SecurityManager.IsReadOnly(10027, value)
            End If
        End Set
    End Property

    ' Perform any ViewModel tear-down for multiple load/unload support
    Public Overloads Overrides Sub Unload()

        If m_PrepareFamilyFoodInstruments IsNot Nothing Then
            m_PrepareFamilyFoodInstruments.Unload()
            ' Removing the handler keeps the inner object's spinner events from reaching this page
            ' after it is unloaded.
            RemoveHandler m_PrepareFamilyFoodInstruments.DisplaySpinner, AddressOf OnDisplaySpinner
        End If

        MyBase.Unload()
    End Sub

#Region " Events "

    ''' <summary>
    ''' Maps the inner object's spinner requests onto the page's loading indicator.
    ''' </summary>
    Private Sub OnDisplaySpinner(ByVal Display As Boolean)
        IsPageLoading = Display
    End Sub

#End Region 'Events

End Class
