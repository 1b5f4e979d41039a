Imports Tormevo.Model


''' <summary>
''' A record used to track what pages have been visited. Must be passed between ViewModels unless
''' used only used for HRA Basics binding.
''' </summary>
Public Class NavigationObject

#Region "Constructor"
#End Region

#Region "Properties"

  ''' <summary>
  ''' Gets or sets the View.
  ''' </summary>
  Public Property View As String

  ''' <summary>
  ''' Gets or sets the ViewModel.
  ''' </summary>
  Public Property ViewModel As ViewModelBase

  ''' <summary>
  ''' Gets or sets the TransactionEntity.
  ''' </summary>
  Public Property ContextObject As ModelBase

  ''' <summary>
  ''' Gets or sets the Intime.
  ''' </summary>
  Public Property InTime As Date

  ''' <summary>
  ''' Gets or sets the Outtime.
  ''' </summary>
  Public Property OutTime As Date

  ''' <summary>
  ''' Gets or sets the StateAgencyID.
  ''' </summary>
  Public Property StateAgencyID As Integer?

  ''' <summary>
  ''' Gets or sets the LocalAgencyID.
  ''' </summary>
  Public Property LocalAgencyID As Integer?

  ''' <summary>
  ''' Gets or sets the ClinicID.
  ''' </summary>
  Public Property ClinicID As Integer?

  ''' <summary>
  ''' Gets or sets the LocationContext.
  ''' </summary>
  Public Property LocationContext As LocationContext

  ''' <summary>
  ''' Gets or sets the determient indicating that the current view can never be navigated to when
  ''' using the Cancel Button.
  ''' </summary>
  Public Property CanNavigateToPageViaCancelButton As Boolean = False

#End Region

#Region "Methods"

  ''' <summary>
  ''' False for Nothing. Two records match when the View strings are equal (VB "=" treats Nothing
  ''' and "" as equal). The context objects must also be the same instance, both Nothing, or the
  ''' same runtime type with the same ID. The type check keeps different entity types with equal
  ''' IDs apart.
  ''' </summary>
  Public Function IsSameAs(ByVal navObj2 As NavigationObject) As Boolean
    Return ((navObj2 IsNot Nothing) AndAlso
            (navObj2.View = Me.View) AndAlso
            (Object.ReferenceEquals(navObj2.ContextObject, Me.ContextObject) OrElse
            ((navObj2.ContextObject IsNot Nothing) AndAlso
             (Me.ContextObject IsNot Nothing) AndAlso
             navObj2.ContextObject.GetType Is Me.ContextObject.GetType AndAlso
             navObj2.ContextObject.ID = Me.ContextObject.ID)))
  End Function

#End Region

End Class
