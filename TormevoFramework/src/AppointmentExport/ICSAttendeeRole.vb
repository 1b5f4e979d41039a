' Four attendee roles, implicitly numbered 0 to 3 in declaration order.
Namespace AppointmentExport
Public Enum ICSAttendeeRole

    OrganizerAttendee
    RequiredAttendee
    OptionalAttendee
    NonParticipantAttendee

End Enum
End Namespace
