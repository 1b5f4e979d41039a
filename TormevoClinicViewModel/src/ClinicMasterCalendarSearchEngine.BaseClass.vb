Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

End Class
