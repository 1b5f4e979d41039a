Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Training Event Type record, as the view models read it.
    ''' </summary>
    Public Class VendorTrainingEventType
        Inherits ModelBase

        Public Property DisplayOrder As Integer
        Public Property ClinicID As Integer
        ''' <summary>
        ''' Held as a String, though the other durations are Integers.
        ''' </summary>
        Public Property IncreamentalDuration As String
        ''' <summary>
        ''' No check in this class ties DefaultTime to MinimumTime or MaximumTime; any order of the
        ''' three can be stored.
        ''' </summary>
        Public Property DefaultTime As Integer
        Public Property MinimumTime As Integer
        Public Property MaximumTime As Integer
        ''' <summary>
        ''' ProviderStartTime and ProviderEndTime are nullable, unlike DefaultTime, MinimumTime and
        ''' MaximumTime, so only these two can be left unset.
        ''' </summary>
        Public Property ProviderStartTime As Integer?
        Public Property ProviderEndTime As Integer?
        Public Property Name As String
        Public Property IsAvailableOpenAccess As Boolean
        Public Property IsAvailableOnline As Boolean
        Public Property IsOverbookingAllowed As Boolean
        Public Property IsNonWic As Boolean
        Public Property IsSystemDefined As Boolean
        Public Property IsNutritionEducationSubType As Boolean
        Public Property IsEnabled As Boolean
    End Class
End Namespace
