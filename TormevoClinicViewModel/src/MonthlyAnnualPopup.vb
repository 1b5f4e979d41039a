Imports Tormevo.Framework.Windows
Imports System.Runtime.CompilerServices
Imports System.Windows.Input

''' <summary>
''' Shows the choice between the monthly report and the annual closeout. The actual work is left to
''' whoever handles the events.
''' </summary>
Public Class MonthlyAnnualPopup
    Inherits ViewModelBase
   
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Each command raises one of these events. Nothing happens unless a handler is attached.
    ''' </summary>
    Event AnnualButtonPressed()               
    Event MonthlyButtonPressed()    
    Event CancelButtonPressed()

    ''' <summary>
    ''' Command used to close popup and run the Annual Closeout
    ''' </summary>
    ''' <value>ICommand field </value>
    ''' <returns>ICommand field</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AnnualCloseoutCommand As ICommand
        Get
            ' Every read returns a new command instance.
            Return New RelayCommand(AddressOf OnAnnualCloseoutCommand)
        End Get
    End Property

    ''' <summary>
    ''' Command used to close popup and run the Monthly report
    ''' </summary>
    ''' <value>ICommand field</value>
    ''' <returns>ICommand field</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MonthlyReportCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMonthlyReportCommand)
        End Get
    End Property

    ''' <summary>
    ''' Command that closes popup dialog
    ''' </summary>
    ''' <value>ICommand field</value>
    ''' <returns>ICommand field</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Determines if the dialog on the form is visible
    ''' </summary>
    ''' <value>Boolean field</value>
    ''' <returns>Boolean field</returns>
    ''' <remarks></remarks>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value

            ' This is raised even when the value is unchanged.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Method that handles the MonthlyButtonPressed command
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub OnMonthlyReportCommand(value As Object)
        ' Monthly and Annual raise their event before hiding, so handlers still see ShowPopup
        ' True. Cancel hides first, so its handlers see False.
        RaiseEvent MonthlyButtonPressed()
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Method that handles the AnnualButtonPressed command
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub OnAnnualCloseoutCommand(value As Object)
        RaiseEvent AnnualButtonPressed()
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Method that handles the CancelButtonPressed command
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub OnCancel(value As Object)
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub

End Class
