Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Conflict record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarConflict
        Public Property CalendarDate As Date
        ''' <summary>
        ''' The Applied lists are kept apart from the same-typed lists further down
        ''' (MasterCalendarSlots, MasterCalendarDayClinicHours, MasterCalendarAssets, Classes); code
        ''' must read the right one of each pair.
        ''' </summary>
        Public Property AppliedMasterCalendarSlots As List(Of MasterCalendarSlot)
        Public Property AppliedClinicHours As List(Of MasterCalendarDayClinicHour)
        Public Property AppliedNutritionEducationClasses As List(Of NutritionEducationClass)
        Public Property AppliedMasterCalendarDayAssets As List(Of MasterCalendarDayAsset)
        ''' <summary>
        ''' A stored flag, not computed from the counts or lists, so whoever fills the entry must
        ''' set it.
        ''' </summary>
        Public Property HasConflicts As Boolean
        ''' <summary>
        ''' Each count is stored apart from its list, so it need not equal that list's Count; keep
        ''' both in step when either changes.
        ''' </summary>
        Public Property AppointmentsCount As Integer
        Public Property Appointments As List(Of Appointment)
        Public Property ClassesCount As Integer
        Public Property Classes As List(Of NutritionEducationClass)
        Public Property MasterCalendarSlotsCount As Integer
        Public Property MasterCalendarSlots As List(Of MasterCalendarSlot)
        Public Property MasterCalendarDayAssetsCount As Integer
        ''' <summary>
        ''' Holds MasterCalendarDayAsset items, unlike Assets, which holds Asset items.
        ''' </summary>
        Public Property MasterCalendarAssets As List(Of MasterCalendarDayAsset)
        Public Property AssetsCount As Integer
        Public Property Assets As List(Of Asset)
        Public Property MasterCalendarDayClinicHoursCount As Integer
        Public Property MasterCalendarDayClinicHours As List(Of MasterCalendarDayClinicHour)
        Public Property StaffEventsCount As Integer
        Public Property StaffEvents As List(Of StaffEvent)
    End Class
End Namespace
