' Holds one vendor's manual food-instrument entry: standard package choices, the chosen package, a
' package count, instrument details and comments. Setters for count and package validate
' themselves and mark the page dirty. Changing the package can also clear the detail list of the
' parent VendorFoodInstrumentGeneration passed to the constructor, and can raise
' OnPackageSelectionChanged. CheckPreSaveValidation reruns those setters for any field not yet
' validated, so errors show even if the user never touched it.
Imports System.Collections.ObjectModel
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class VendorManualFoodInstrument : Inherits ViewModelBase
#Region "Property Members"
    Private m_StandardPackages As List(Of ManualTemplate)
    Private m_SelectedStandardFoodPackage As ManualTemplate
    Private m_SelectedPackage As String
    Private m_PackageCount As Integer
    Private m_StandardFoodPackageCount As Integer
    Private m_VendorFoodInstrumentGeneration As VendorFoodInstrumentGeneration
    ''' <summary>
    ''' Starts True and is set back to True whenever a package change clears the parent's detail
    ''' list.
    ''' </summary>
    Private m_IsDetailListNew As Boolean = True
#End Region
#Region "Events"
    Public Event OnPackageSelectionChanged()
#End Region
    Public Property StandardFoodPackages() As List(Of ManualTemplate)
        Get
            Return m_StandardPackages
        End Get
        Set(ByVal value As List(Of ManualTemplate))
            m_StandardPackages = value
        End Set
    End Property

    ''' <summary>
    ''' The parent generation object is kept and changed later by the SelectedStandardFoodPackage
    ''' setter, so it must not be Nothing.
    ''' </summary>
    Public Sub New(VendorFoodInstrumentGeneration As VendorFoodInstrumentGeneration)
        m_VendorFoodInstrumentGeneration = VendorFoodInstrumentGeneration
    End Sub

    Public Property StandardFoodPackageCount() As Integer
        Get
            Return m_StandardFoodPackageCount
        End Get
        Set(ByVal value As Integer)
            m_StandardFoodPackageCount = value
            ' Validation runs before the page is marked dirty, so even a value of zero is stored,
            ' flagged as an error and counts as a change.
            Validate("StandardFoodPackageCount")
            PageIsDirty = True
        End Set
    End Property

    Public Property SelectedStandardFoodPackage() As ManualTemplate
        Get
            Return m_SelectedStandardFoodPackage
        End Get
        Set(ByVal value As ManualTemplate)
            'Packages Not Showing in Vendor Food instruemnt Gen.when we changed from one to another package
            Dim boolIsSame As Boolean = False
            ' boolIsSame decides whether OnPackageSelectionChanged is raised at the end of this
            ' setter.
            If m_SelectedStandardFoodPackage IsNot Nothing Then
                ' True only when both packages have a FoodClassificationID and the IDs differ. For
                ' example, 3 to 5 gives True and 3 to 3 gives False. If either ID is null,
                ' GetValueOrDefault gives False. Clearing the selection to Nothing also gives
                ' False.
                boolIsSame = value IsNot Nothing AndAlso (m_SelectedStandardFoodPackage.FoodClassificationID <> value.FoodClassificationID).GetValueOrDefault()
            Else
                ' The first selection made from nothing always counts as a change.
                boolIsSame = True
            End If
            m_SelectedStandardFoodPackage = value
            Validate("SelectedStandardFoodPackage")
            RaisePropertyChanged("SelectedStandardFoodPackage")
            ' When PrinterFlag is set, any package change, even to the same classification,
            ' empties the parent's detail list.
            If m_VendorFoodInstrumentGeneration.PrinterFlag = True Then
                IsDetailListNew = True
                If m_VendorFoodInstrumentGeneration.FoodInstrumentDetailList.Any Then
                    m_VendorFoodInstrumentGeneration.FoodInstrumentDetailList.Clear()
                End If
            End If
            m_VendorFoodInstrumentGeneration.SelectedVendorManualFoodInstruemnt = m_VendorFoodInstrumentGeneration.SelectedVendorManualFoodInstruemnt
            m_VendorFoodInstrumentGeneration.IsPrintVisible = m_VendorFoodInstrumentGeneration.IsPrintVisible
            PageIsDirty = True
            If boolIsSame Then
                RaiseEvent OnPackageSelectionChanged()
            End If
        End Set
    End Property

    Public Property IsDetailListNew As Boolean
        Get
            Return m_IsDetailListNew
        End Get
        Set(ByVal value As Boolean)
            m_IsDetailListNew = value
        End Set
    End Property

    Private m_FoodInstrumentDetails As New ObservableCollection(Of VendorFoodInstrumentDetail)
    Public Property VendorFoodInstrumentDetails() As ObservableCollection(Of VendorFoodInstrumentDetail)
        Get
            Return m_FoodInstrumentDetails
        End Get
        Set(ByVal value As ObservableCollection(Of VendorFoodInstrumentDetail))
            m_FoodInstrumentDetails = value
        End Set
    End Property

    Private m_Comment As String
    Public Property Comments() As String
        Get
            Return m_Comment
        End Get
        Set(ByVal value As String)
            m_Comment = value
        End Set
    End Property

    ''' <summary>
    ''' Each property is assigned to itself so its setter runs Validate. This also sets PageIsDirty.
    ''' If no package was chosen yet, it raises OnPackageSelectionChanged, because boolIsSame is
    ''' True when the previous value is Nothing.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("StandardFoodPackageCount") Then _
           StandardFoodPackageCount = m_StandardFoodPackageCount

        If Not HasBeenValidated("SelectedStandardFoodPackage") Then _
            SelectedStandardFoodPackage = m_SelectedStandardFoodPackage
    End Sub

    Private Sub Validate(propertyName As String)
        Select Case propertyName

            Case "StandardFoodPackageCount"
                ClearValidationErrors("StandardFoodPackageCount")
                ' Negative counts are rejected too. For example, both 0 and -1 add the same error.
                If StandardFoodPackageCount <= 0 Then
                    AddValidationError("StandardFoodPackageCount", StringTable.Food.FoodInstrument.ValidationErrorMessages.StandardFoodPackageCountZero, MessageType.Erratum)
                End If

            Case "SelectedStandardFoodPackage"
                ClearValidationErrors("SelectedStandardFoodPackage")
                If SelectedStandardFoodPackage Is Nothing Then
                    AddValidationError("SelectedStandardFoodPackage", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectStandardFoodPackageType, MessageType.Erratum)
                Else
                    ' A package whose Name is Nothing is treated like no selection and gets the
                    ' same message.
                    If SelectedStandardFoodPackage.Name Is Nothing Then
                        AddValidationError("SelectedStandardFoodPackage", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectStandardFoodPackageType, MessageType.Erratum)
                    End If
                End If

        End Select
    End Sub
End Class
