' Wraps a time-slot language model and pushes each assigned time slot and language into it, so the
' model stays in step with what the view model exposes. Setting either property to Nothing updates
' only the view-model field and leaves the model's previous value in place.
Imports System.ComponentModel.DataAnnotations

Public Class AppointmentSlotTemplateTimeSlotLanguage
    Inherits ViewModelBase


    Private m_AppointmentSlotTemplateTimeSlotLanguageModel As Model.AppointmentSlotTemplateTimeSlotLanguage


    Private m_Language As Tormevo.Clinic.ViewModel.Lookup.LanguageSpoken


    Public Property AppointmentSlotTemplateTimeSlot() As Model.AppointmentSlotTemplateTimeSlot
        Get
            Return m_AppointmentSlotTemplateTimeSlot
        End Get
        Set(value As Model.AppointmentSlotTemplateTimeSlot)
            m_AppointmentSlotTemplateTimeSlot = value
            If Not m_AppointmentSlotTemplateTimeSlot Is Nothing Then
                m_AppointmentSlotTemplateTimeSlotLanguageModel.TimeSlot = m_AppointmentSlotTemplateTimeSlot
            End If
        End Set
    End Property
    Private m_AppointmentSlotTemplateTimeSlot As Model.AppointmentSlotTemplateTimeSlot


    Public Property Language() As Tormevo.Clinic.ViewModel.Lookup.LanguageSpoken
        Get
            Return m_Language
        End Get
        Set(value As Tormevo.Clinic.ViewModel.Lookup.LanguageSpoken)
            m_Language = value
            If m_Language IsNot Nothing Then
                ' The model receives the lookup's LanguageSpokenModel, not the lookup object
                ' itself.
                m_AppointmentSlotTemplateTimeSlotLanguageModel.LanguageSpoken = m_Language.LanguageSpokenModel
            End If
        End Set
    End Property


    Public Sub New()
    End Sub

End Class
