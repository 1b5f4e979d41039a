' Builds a display model of a medical documentation record from a journal history entry.
' Initialize loads the full record by the entry's ActivityId and keeps it in
' m_MedicalDocumentation. It then looks up each detail's food subcategory and adds a
' FoodPrescriptionHelperClass row with that subcategory's description and unit of measure. The
' effective, expiration and last-modified dates and the reason are not copied: their properties
' read and write the loaded record directly, so they depend on Initialize having stored one.
' Activity description, participant name and staff name are copied from the entry into fields.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class MedicalDocumentationJournalTransaction

    Public Sub New(MedicalDocumentation As JournalTransactionHistory)
        Initialize(MedicalDocumentation)
    End Sub
#Region " Constructors "
    Public Sub Initialize(MedicalDocumentation As JournalTransactionHistory)
        Dim objLCJournalTransactionHist As New JournalTransactionHistory
        m_MedicalDocumentation = New Model.MedicalDocumentation
        ' Every date and reason property below reads and writes through the record stored here.
        m_MedicalDocumentation = Model.MedicalDocumentation.GetMedicalDocumentation(MedicalDocumentation.ActivityId)
        Dim objLCMedicalDocumentationDetail As Model.MedicalDocumentationDetail
        Dim objLCFoodSubcategory As Model.FoodSubcategory

        For Each objLCMedicalDocumentationDetail In m_MedicalDocumentation.MedicalDocumentationDetails
            ' One subcategory lookup is made per detail row, keyed by FoodSubcategoryID, so a
            ' record with five details makes five lookups.
            objLCFoodSubcategory = Model.FoodSubcategory.GetFoodSubcategory(objLCMedicalDocumentationDetail.FoodSubcategoryID)

            Dim ObjFoodPrescriptionHelperClass As New FoodPrescriptionHelperClass
            ObjFoodPrescriptionHelperClass.Description = objLCFoodSubcategory.Description
            ObjFoodPrescriptionHelperClass.UOM = objLCFoodSubcategory.UnitOfMeasure
            ' The unit name comes from the subcategory's category-code lookup rather than from
            ' UnitOfMeasure.Name, and no Quantity is set on these rows.
            ObjFoodPrescriptionHelperClass.UOMName = objLCFoodSubcategory.GetUnitOfMeasureByCategoryCode
            GetMedicalDocumentationDetailsForPrescription.Add(ObjFoodPrescriptionHelperClass)

        Next

        m_ActivityDescription = MedicalDocumentation.ActivityDescription
        m_ParticipantName = MedicalDocumentation.IndividualName
        m_StaffName = MedicalDocumentation.WICStaffNameModified
    End Sub
#End Region

#Region " Properties "

    Public Property EffectiveDate() As Date
        Get
            ' Taking the date part drops the time of day, so a value at 14:30 is returned as
            ' midnight of the same day. The setter stores the full value.
            Return m_MedicalDocumentation.EffectiveDate.Date
        End Get
        Set(ByVal value As Date)
            m_MedicalDocumentation.EffectiveDate = value
        End Set
    End Property


    Public Property ExpirationDate() As Date
        Get
            ' As with EffectiveDate, a read returns midnight of the stored day, while a write
            ' keeps the full value.
            Return m_MedicalDocumentation.ExpirationDate.Date
        End Get
        Set(ByVal value As Date)
            m_MedicalDocumentation.ExpirationDate = value
        End Set
    End Property


    Public Property Reason() As String
        Get
            Return m_MedicalDocumentation.MedicalReason.Name
        End Get
        Set(ByVal value As String)
            ' Writing renames the MedicalReason object held by the record; it does not change
            ' which reason the record refers to.
            m_MedicalDocumentation.MedicalReason.Name = value
        End Set
    End Property

    Private m_StaffName As String
    Public Property StaffName() As String
        Get
            Return m_StaffName
        End Get
        Set(ByVal value As String)
            m_StaffName = value
        End Set
    End Property

    Private m_ActivityDescription As String
    Public Property ActivityDescription() As String
        Get
            Return m_ActivityDescription
        End Get
        Set(ByVal value As String)
            m_ActivityDescription = value
        End Set
    End Property


    Private m_ParticipantName As String

    Public Property ParticipantName() As String
        Get
            Return m_ParticipantName
        End Get
        Set(ByVal value As String)
            m_ParticipantName = value
        End Set
    End Property

    Private m_MedicalDocumentation As Model.MedicalDocumentation
    Public Property MedicalDocumentation() As Model.MedicalDocumentation
        Get
            Return m_MedicalDocumentation
        End Get
        Set(ByVal value As Model.MedicalDocumentation)
            ' Replacing the record changes what the date and reason properties read. The detail
            ' rows and copied names stay as Initialize built them.
            m_MedicalDocumentation = value
        End Set
    End Property

    Private m_Signature As Model.Signature
    Public ReadOnly Property Signature() As Model.Signature
        Get
            Return m_Signature
        End Get
    End Property

    Public Property LastModifiedDate As Date
        Get
            ' The time of day is dropped on read, as with the other date properties, while the
            ' setter stores the full value.
            Return m_MedicalDocumentation.LastModifiedDate.Date
        End Get
        Set(value As Date)
            m_MedicalDocumentation.LastModifiedDate = value
        End Set
    End Property

    Private m_GetMedicalDocumentationDetailsForPrescription As List(Of FoodPrescriptionHelperClass)
    ''' <summary>
    ''' The list is created empty on first read, so Initialize can add to it without assigning it
    ''' first. Setting Nothing leads to a new empty list on the next read.
    ''' </summary>
    Public Property GetMedicalDocumentationDetailsForPrescription() As List(Of FoodPrescriptionHelperClass)
        Get
            If m_GetMedicalDocumentationDetailsForPrescription Is Nothing Then
                m_GetMedicalDocumentationDetailsForPrescription = New List(Of FoodPrescriptionHelperClass)
            End If
            Return m_GetMedicalDocumentationDetailsForPrescription
        End Get
        Set(ByVal value As List(Of FoodPrescriptionHelperClass))
            m_GetMedicalDocumentationDetailsForPrescription = value
        End Set
    End Property

#End Region

End Class
