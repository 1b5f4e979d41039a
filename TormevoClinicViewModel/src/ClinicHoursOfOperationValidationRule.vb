' Validates one day's clinic opening time slots as a WPF binding-group rule. It produces one
' ValidationResult whose message joins every error with line breaks. Validate pulls the
' ClinicDefaultHoursOfOperationVM items out of the BindingGroup. ValidateCurrentDay then checks a
' single row with ValidateCurrentRow, or compares every pair of rows with ValidateDayTimeSlots
' when there are two or more. An end time of 00:00 is treated as midnight at the end of the day,
' through EndOfDayAware and the zero-tick guard in ValidateCurrentRow.
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data
Public Class ClinicHoursOfOperationValidationRule
    Inherits ValidationRule

    ' Overrides the Validate method of the ValidationRule class.
    Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult

        ' A rule attached to a single binding instead of a BindingGroup always passes.
        If (Not TypeOf value Is BindingGroup) = True Then
            Return New ValidationResult(True, Nothing)
        End If
        
        Dim bindgrp As BindingGroup = TryCast(value, BindingGroup)
        ' Items of any other type in the group are ignored.
        Dim operationTimeSlots As List(Of ClinicDefaultHoursOfOperationVM) = bindgrp.Items.OfType(Of ClinicDefaultHoursOfOperationVM)().ToList()
        Dim lstErrors As List(Of String) = ValidateCurrentDay(operationTimeSlots)

        If lstErrors.Count <> 0 Then
            Return New ValidationResult(False, String.Join(vbCrLf, lstErrors.ToArray()))
        Else
            Return New ValidationResult(True, Nothing)
        End If

    End Function

    Private Function ValidateCurrentDay(ByVal SourceList As List(Of ClinicDefaultHoursOfOperationVM)) As List(Of String)
        Dim lstErrors As New List(Of String)
        Select Case SourceList.Count
                ' Zero rows fall out of the Select to ValidateDayTimeSlots, whose loop runs no
                ' iterations, so an empty day has no errors.
                Case 0
                Case 1
                    Return ValidateCurrentRow(SourceList(0))

            End Select
            Return ValidateDayTimeSlots(SourceList.ToList())
    End Function


    Private Function ValidateCurrentRow(ByVal CurrentRow As ClinicDefaultHoursOfOperationVM) As List(Of String)
        Dim lstErrors As New List(Of String)

        With CurrentRow
            ' Empty start and end times are reported first. The ordering check runs only when both
            ' are present and the end is not 00:00. For example, 09:00–08:00 fails, while
            ' 22:00–00:00 passes because 00:00 means end of day.
            If Not .StartTime.HasValue Then lstErrors.Add(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.EmptyStartTime)
            If Not .EndTime.HasValue Then lstErrors.Add(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.EmptyEndTime)

            ' Check for end time before start time
            If lstErrors.Count = 0 AndAlso .EndTime.HasValue AndAlso CType(.EndTime, TimeSpan).Ticks > 0 AndAlso .StartTime >= .EndTime Then _
                lstErrors.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.InvalidStartTime, .EndTimeString))
        End With
        Return lstErrors
    End Function

    ' Function to check if start time is smaller than previous end time or end time is larger than the next start time
    Private Function ValidateDayTimeSlots(ByVal timeslots As List(Of ClinicDefaultHoursOfOperationVM)) As List(Of String)
            Dim lstErrors As New List(Of String)
            ' The outer index stops one short of the last row because each row i is compared with
            ' every later row j; the last row is validated only as some j.
            For i As Integer = 0 To timeslots.Count - 2 Step 1
                Dim currentTimeSlot As ClinicDefaultHoursOfOperationVM = timeslots(i)

                lstErrors.AddRange(ValidateCurrentRow(currentTimeSlot))

                ' lstErrors accumulates across all iterations. Once any error exists, no further
                ' pairs are compared, although later rows still get their own row checks as i
                ' advances.
                If lstErrors.Count = 0 Then
                    For j As Integer = i + 1 To timeslots.Count - 1 Step 1
                        lstErrors.AddRange(ValidateCurrentRow(timeslots(j)))
                    If lstErrors.Count = 0 Then
                        ' Endpoint checks use inclusive bounds and raw end times, so slots that
                        ' merely touch conflict. For example, a current 08:00–12:00 and a later
                        ' 12:00–14:00 row give ConflictedStartTime.
                        If timeslots(j).StartTime IsNot Nothing Then
                                ' First Check Start Time Overlap cases
                                If timeslots(j).StartTime >= currentTimeSlot.StartTime AndAlso timeslots(j).StartTime <= currentTimeSlot.EndTime Then _
                                    lstErrors.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.ConflictedStartTime, currentTimeSlot.StartTimeString, currentTimeSlot.EndTimeString))
                            End If

                            If timeslots(j).EndTime IsNot Nothing Then
                                ' Check End Time Overlap cases
                                If timeslots(j).EndTime >= currentTimeSlot.StartTime AndAlso timeslots(j).EndTime <= currentTimeSlot.EndTime Then _
                                    lstErrors.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.ConflictedEndTime, currentTimeSlot.StartTimeString, currentTimeSlot.EndTimeString))
                            End If

                            ' Containment is checked only when no endpoint conflict was found.
                            ' EndOfDayAware lets a 00:00 end compare as 24:00, so a later
                            ' 20:00–00:00 row checked against a current 21:00–22:00 counts as
                            ' overlapping the current slot.
                            If lstErrors.Count = 0 AndAlso timeslots(j).StartTime IsNot Nothing AndAlso timeslots(j).EndTime IsNot Nothing Then
                            '
                                '   T1.Start <= Current.Start < Current.End <= T1.End ( overlap current )
                                '     OR
                                '   Current.Start <= T1.Start < T1.End <= Current.End ( fall between current )
                                '      
                                ' will be checked here
                            '
                            If timeslots(j).StartTime <= currentTimeSlot.StartTime AndAlso EndOfDayAware(timeslots(j).EndTime) >= EndOfDayAware(currentTimeSlot.EndTime) Then ' overlap current
                                lstErrors.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.OverlappedTime,
                                                        timeslots(j).StartTimeString,
                                                        timeslots(j).EndTimeString,
                                                        currentTimeSlot.StartTimeString,
                                                        currentTimeSlot.EndTimeString))
                            End If

                            If timeslots(j).StartTime >= currentTimeSlot.StartTime AndAlso EndOfDayAware(timeslots(j).EndTime) <= EndOfDayAware(currentTimeSlot.EndTime) Then ' fall between

                                lstErrors.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.FallBetweenTime,
                                                        timeslots(j).StartTimeString,
                                                        timeslots(j).EndTimeString,
                                                        currentTimeSlot.StartTimeString,
                                                        currentTimeSlot.EndTimeString))
                            End If

                            End If
                        End If
                    Next
                End If
            Next

        Return lstErrors
    End Function

    ' An end time of 00:00 means the end of the day.
    Friend Shared Function EndOfDayAware(ByVal endTime As TimeSpan?) As TimeSpan?
        ' Example: 00:00 becomes 1.00:00:00 (24 hours), which compares after 23:00. Any other
        ' value, or Nothing, passes through unchanged.
        If endTime.HasValue AndAlso endTime.Value.Ticks = 0 Then Return TimeSpan.FromDays(1)
        Return endTime
    End Function


End Class
