' Provides view models for returning formula from a participant's food instruments and for showing
' a participant's risk contact history. ReturnFormula takes its family and individual from the
' navigation manager when it is built. ReturnedCheck wraps one food instrument and works out its
' formula subcategory, a unit quantity and the fluid ounces per unit; FoodSubCategoryWrapper holds
' that subcategory for display. RiskContactHistoryItemVM wraps a risk contact with its
' certification dates and WIC category, builds a history item for each contact detail, and opens
' the contact's scanned documents through a scanning dialog view model handed in by the caller.
Imports Tormevo.Clinic.ViewModel.Common
Imports Tormevo.Clinic.ViewModel.ClinicVisit
Imports Tormevo.Clinic.ViewModel.Individuals
Imports System.DirectoryServices.ActiveDirectory
Imports Tormevo.Clinic.ViewModel.EBT
Imports Tormevo.Clinic.ViewModel.CmdProcessor
Imports Ionic.Zip
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Notes
Imports Tormevo.Clinic.ViewModel.PrintingUtilities
Imports Tormevo.Clinic.ViewModel.PrintingUtilities.ReceiptToPrint
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.Books
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model
Imports System.Transactions
Imports System.Transactions.IsolationLevel
Imports System.Data.Objects
Imports System.Data.Entity.Core.Objects
Imports Tormevo.Framework.ChangeTracking
Imports DataSync.Framework
Imports Tormevo.Framework.DateTimeOffsetClass
Imports Tormevo.Clinic.ViewModel.FoodInstruments
Imports crds_dbsync
Imports Tormevo.Logging

Partial Public Class ReturnFormula
    Inherits ViewModelBase

    ''' <summary>Returns formula for the family and participant open in the participant folder.</summary>
    Public Sub New()
        ' Captures whichever family and individual are current in the navigation manager at
        ' construction time; later navigation does not change these fields here.
        m_Family = ParticipantServicesNavigationManager.Current.CurrentFamily
        m_SelectedIndividual = ParticipantServicesNavigationManager.Current.CurrentIndividual
    End Sub

End Class

#Region "Helper Classes"

Public Class ReturnedCheck
    Inherits ViewModelBase
    Private m_FoodInstrument As FoodInstrument
    Private m_Quantity As Integer

    Public Sub New(foodInstrument As FoodInstrument)
        m_FoodInstrument = foodInstrument
        ' SubCategory is computed from the instrument, so bindings are told to read it once the
        ' instrument is set.
        RaisePropertyChanged("SubCategory")
    End Sub

    Public ReadOnly Property SerialNumber As Decimal
        Get
            Return m_FoodInstrument.SerialNumber
        End Get
    End Property

    Public ReadOnly Property FoodInstrument As FoodInstrument
        Get
            Return m_FoodInstrument
        End Get
    End Property

    ''' <summary>
    ''' Reading this property also sets m_Quantity and ReconciliatedFluidOunces, so Quantity and
    ''' ReconciliatedFluidOunces depend on it having been evaluated. A missing first-use date falls
    ''' back to today, and a missing issue date falls back to now, before the reconstituted ounces
    ''' are looked up.
    ''' </summary>
    Public ReadOnly Property SubCategory As FoodSubCategoryWrapper
        Get
            Dim FirstUseDate As DateTime = TormevoDate.Today
            If m_FoodInstrument.FirstUseDate.HasValue = True Then
                FirstUseDate = m_FoodInstrument.FirstUseDate.Value
            End If

            Dim FirstIssueDateTime As DateTime = TormevoDateTime.Now
            If m_FoodInstrument.IssuedDate.HasValue Then
                FirstIssueDateTime = m_FoodInstrument.IssuedDate.Value
            End If
            For Each fid As FoodInstrumentDetail In m_FoodInstrument.FoodInstrumentDetails
                ' Only the first formula detail in the instrument is used; later details are never
                ' examined. Example: a detail quantity of 52 with 13 reconstituted ounces per unit
                ' gives a quantity of 4, and a fractional quotient is passed to RoundUp. When the
                ' ounces value is 0 or less, the quantity becomes 0 so there is no division by
                ' zero.
                If fid.FoodSubcategory.IsFormula() Then
                    'calculate quantity from fid quantity and one fop fluid ounces then rounds up
                    m_Quantity = If(fid.FoodSubcategory.ReconstitutedFluidOunces(FirstUseDate, FirstIssueDateTime) > 0, FoodSubcategory.RoundUp(fid.Quantity / fid.FoodSubcategory.ReconstitutedFluidOunces(FirstUseDate, FirstIssueDateTime)), 0)
                    ' Stores the per-unit ounces used for the quantity calculation so callers can
                    ' read it alongside Quantity.
                    ReconciliatedFluidOunces = fid.FoodSubcategory.ReconstitutedFluidOunces(FirstUseDate, FirstIssueDateTime)

                    Return New FoodSubCategoryWrapper(fid.FoodSubcategory)
                End If
            Next

            ' An instrument with no formula detail yields Nothing and leaves m_Quantity as it was.
            ' Quantity clears m_Quantity in that case.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Quantity As Integer
        Get
            ' Evaluating SubCategory here recomputes m_Quantity on every read. The reset to 0
            ' covers instruments without formula, where the getter would otherwise return a stale
            ' value.
            If SubCategory Is Nothing Then
                m_Quantity = 0
            End If
            Return m_Quantity
        End Get
    End Property
    ''' <summary>
    ''' Stays 0 until the SubCategory getter has found a formula detail.
    ''' </summary>
    Public Property ReconciliatedFluidOunces As Decimal

End Class
'wrapper around FoodSubCategory to work around the only display working for single item list
'it will display the same value in both columns of the SubCategory list
'description isn't needed, helps for debugging
Public Class FoodSubCategoryWrapper
    Private m_FoodSubcategory As FoodSubcategory
    ''' <summary>
    ''' ID and Description read through to the wrapped entity on each call, so they always show its
    ''' current values.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return m_FoodSubcategory.ID
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return m_FoodSubcategory.Description
        End Get
    End Property
    Public ReadOnly Property FoodSubCategory As FoodSubcategory
        Get
            Return m_FoodSubcategory
        End Get
    End Property
    Public Sub New(foodSubCategory As FoodSubcategory)
        m_FoodSubcategory = foodSubCategory
    End Sub
End Class
#End Region

#Region "Fileds Date and Quantity"
''' <summary>
'''  RiskContactHistoryItemVM :List view end date is calculated based on this vm.
''' </summary>
''' <remarks></remarks>
Public Class RiskContactHistoryItemVM
    Inherits ViewModelBase

#Region "Fields RiskContact Fields"
    Private m_RiskContact As RiskContact
#End Region

#Region "Fields RiskContactDetail history list"
    ''' <summary>
    ''' Filled once by the constructor and not rebuilt afterwards.
    ''' </summary>
    Private m_RiskContactDetailHistoryItemList As New List(Of RiskContactDetailHistoryItem)
#End Region

#Region "Fields Parent Model object date and Quantity"
    Private m_CertificationStartDate As Date
    Private m_CertificationEndDate As Date
    Private m_CertificationWICCategory As Lookup.WicCategory
#End Region

#Region "Fields Child Detail View Model"
    Private m_ScanningDialogsVM As ScanningDialogsControlVM
#End Region

#Region "Properties RiskContact Properties"
    Public ReadOnly Property RiskContact As RiskContact
        Get
            Return m_RiskContact
        End Get
    End Property

    Public ReadOnly Property ContactDate As Date
        Get
            Return m_RiskContact.ContactDate
        End Get
    End Property

    Public ReadOnly Property ContactStaff() As String
        Get
            ' Follows the contact's staff user navigation property to get the name to display.
            Return m_RiskContact.ContactStaffAppUser.UserName
        End Get
    End Property

    Public ReadOnly Property CreatedDate() As String
        Get
            Return m_RiskContact.CreatedDate.ToString()
        End Get
    End Property

    Public ReadOnly Property LastModifiedDate() As String
        Get
            Return m_RiskContact.LastModifiedDate.ToString()
        End Get
    End Property

    Public ReadOnly Property CreatedBy() As String
        Get
            Return m_RiskContact.CreatedByAppUser.UserName
        End Get
    End Property

    Public ReadOnly Property LastModifiedBy() As String
        Get
            Return m_RiskContact.LastModifiedByAppUser.UserName
        End Get
    End Property

    Public Property Individual As Individual
        Get
            Return m_RiskContact.Individual
        End Get
        Set(value As Individual)
            m_RiskContact.Individual = value
            RaisePropertyChanged("Individual")
        End Set
    End Property

#End Region

#Region "Properties Parent Model object date and Quantity"
    Public ReadOnly Property RiskContactDetailHistoryItemList As List(Of RiskContactDetailHistoryItem)
        Get
            Return m_RiskContactDetailHistoryItemList
        End Get
    End Property
    Public ReadOnly Property CertificationStartDate As Date
        Get
            Return m_CertificationStartDate
        End Get
    End Property
    Public ReadOnly Property CertificationEndDate As Date
        Get
            Return m_CertificationEndDate
        End Get
    End Property
    Public ReadOnly Property CertificationWICCategory As String
        Get
            ' Returns the name of the category resolved from configuration in the constructor.
            Return m_CertificationWICCategory.Name
        End Get
    End Property
#End Region

#Region "IsEnabled Property"
    ''' <summary>
    ''' List view of Scanned docuemts will be disabled or enabled based off this.
    ''' </summary>
    Public ReadOnly Property HasScannedDocuments() As Boolean
        Get
            ' Any scanned document at all counts; the list's contents are not inspected.
            If RiskContact.ScannedDocuments.Count > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region

#Region "Constructor RiskContact Constructor"
    ''' <param name="RiskContactTuple">RiskContact Tuple (RiskContact, Certification Start Date, Certification End Date, WIC Category ID)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal RiskContactTuple As Tuple(Of RiskContact, Date, Date, Integer), Optional ScanningDialogsVM As ScanningDialogsControlVM = Nothing)
        ' Tuple order is contact, certification start date, certification end date, then WIC
        ' category ID.
        m_RiskContact = RiskContactTuple.Item1
        If m_RiskContact.RiskContactDetails.Count > 0 Then
            ' Adds one history item per contact detail, in the order the details are enumerated.
            For Each rcd In m_RiskContact.RiskContactDetails
                m_RiskContactDetailHistoryItemList.Add(New RiskContactDetailHistoryItem(rcd))
            Next
        End If

        'Set SubVM
        m_ScanningDialogsVM = ScanningDialogsVM

        'Set CardVM
        m_CertificationStartDate = RiskContactTuple.Item2
        ' Item2 and Item3 hold the certification period and are kept only for display.
        m_CertificationEndDate = RiskContactTuple.Item3
        ' Single throws if no configured category has this ID, or if more than one does, so
        ' construction fails for an unknown category ID.
        m_CertificationWICCategory = ConfigurationVM.WicCategories.Where(Function(_Category As Lookup.WicCategory) _Category.ID = RiskContactTuple.Item4).Single
    End Sub
#End Region

#Region "Property ScannedDocumentListCommand"
    Public ReadOnly Property ScannedDocumentListCommand As ICommand
        Get
            ' Each read of the property creates a new RelayCommand wired to the two handlers
            ' below.
            Return New RelayCommand(AddressOf OnScannedDocumentList, AddressOf CanScannedDocumentList)
        End Get
    End Property

    Private Sub OnScannedDocumentList(ByVal param As Object)
        ' The permission code is set before the dialog opens, so the dialog runs under the view
        ' permission rather than any code left from an earlier use of the shared dialog view
        ' model.
        m_ScanningDialogsVM.AppPermissionCode = ApplicationPermission.ViewScannedDocRecord
        ' Passes the contact's own scanned documents collection to the list dialog; the other two
        ' arguments are left as Nothing.
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(RiskContact.ScannedDocuments, Nothing, Nothing)
    End Sub

    Private Function CanScannedDocumentList(ByVal param As Object) As Boolean
        ' Whether the command can run is decided by SecurityManager.HasAccess, given the view
        ' permission together with whether this contact has any scanned documents.
        Return SecurityManager.HasAccess(ApplicationPermission.ViewScannedDocRecord, HasScannedDocuments())
    End Function

#End Region

End Class


#End Region
