''' <summary>
''' The earlier family assessment contacts of a family.
''' </summary>
Public Class FamilyAssessmentContactHistory
    Inherits ViewModelBase

    Private ReadOnly m_Contact As Model.FamilyAssessmentContact
    Private m_Contacts As List(Of Model.FamilyAssessmentContact)

    ''' <summary>The history of the family of that contact.</summary>
    Public Sub New(ByVal Contact As Model.FamilyAssessmentContact)
        m_Contact = Contact
    End Sub

    ''' <summary>The family's stored contacts, latest first (read on first use).</summary>
    Public ReadOnly Property Contacts As List(Of Model.FamilyAssessmentContact)
        Get
            If m_Contacts Is Nothing Then
                m_Contacts = If(m_Contact.Family Is Nothing, New List(Of Model.FamilyAssessmentContact), Model.FamilyAssessmentContact.GetFamilyAssessmentContacts(m_Contact.Family.ID))
            End If
            Return m_Contacts
        End Get
    End Property

End Class
