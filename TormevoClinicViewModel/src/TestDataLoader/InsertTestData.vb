' Fills a weekly summary with fake family appointment events for testing or display. For each
' resource day, it builds one FamilyAppointmentEvent with a copy of that day's group. It then adds
' four appointments to that event and puts the event in the day's scheduled events.
Imports Tormevo.Framework
Imports Tormevo.Model.Lookup

Namespace TestDataLoader

    Module InsertTestData

        ''' <summary>
        ''' Add a bunch of fake Family Events to the weekly summary
        ''' </summary>
        ''' <param name="Summary"></param>
        ''' <remarks></remarks>
        Public Sub AddFakeFamilyEvents(ByRef Summary As SummaryDaySummary)
            ' Each day's Group is read for its fields, so every day in the summary must have a
            ' Group.
            For Each day As IResourceDay In Summary.ResourceDaysWithAllChildren
                ' The event ID below comes from the clock as minute × 1000000 + second × 10000 +
                ' millisecond. At 12:34:56.789 that gives 34,000,000 + 560,000 + 789 = 34,560,789.
                ' Events built in the same millisecond get the same ID.
                Dim dayStart = day.Date.DayAtMidnight
                '-- Add Create FamilyAppointment
                Dim FE = New FamilyAppointmentEvent() With
                    {.ID = (Now.Minute * 1000000) + (Now.Second * 10000) + Now.Millisecond,
                        .Description = "Description ",
                        .EventSubType = New CalendarEventSubType() With {
                            .ID = 10,
                            .Name = "SubType.Name ",
                            .Description = "SubType.Description ",
                            .MinimumTime = 30,
                            .DefaultTime = 60,
                            .MaximumTime = 120,
                            .IncreamentalDuration = 30,
                            .EventType = CalendarEventType.CalendarAppointment,
                            .ShortName = "ShortName "},
                        .Subject = "Subject ",
                        .Group = New CalendarGroup() With {.Description = day.Group.Description, .GroupType = day.Group.GroupType, .ID = day.Group.ID, .Name = day.Group.Name},
                        .GroupingID = 1000,
                        .Location = "The Roof"}
                ' Runs for i = 0 to 3, giving four appointments that all run 9:00 to 10:00 on that
                ' day. Only the "i" suffix on their text fields tells them apart.
                For i As Integer = 0 To 3
                    FE.Appointments.Add(New CalendarAppointment With {.StartTime = dayStart.AddHours(9), .EndTime = dayStart.AddHours(10),
                                                .Description = "Description " & i.ToString(),
                                                .EventSubType = New CalendarEventSubType() With {
                                                    .ID = 10,
                                                    .Name = "SubType.Name " & i.ToString(),
                                                    .Description = "SubType.Description " & i.ToString(),
                                                    .MinimumTime = 30,
                                                    .DefaultTime = 60,
                                                    .MaximumTime = 120,
                                                    .IncreamentalDuration = 30,
                                                    .EventType = CalendarEventType.CalendarAppointment,
                                                    .ShortName = "ShortName " & i.ToString()
                                                },
                                                .Subject = "Subject " & i.ToString(),
                                                .Group = New CalendarGroup() With {.Description = day.Group.Description, .GroupType = day.Group.GroupType, .ID = day.Group.ID, .Name = day.Group.Name},
                                                .GroupingID = 1000,
                                                .Location = "The Roof",
                                                .CalendarEventMadeType = New CalendarEventMadeType() With {.Description = "MadeType", .ID = 8, .Name = "MadeTypeName"}
                                                })
                Next
                ' One event is added per day, holding all four appointments.
                day.ScheduledEvents.Add(FE)
            Next
        End Sub

    End Module

End Namespace
