Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' SystemProcesses values the view models compare against.
    ''' </summary>
    Public Enum SystemProcesses
        ''' <summary>
        ''' Values count up from 0 in this order, and SystemProcess.GetByID uses each value as the
        ''' ID and the member's name as Name, so reordering or renaming changes both.
        ''' </summary>
        Redemption
        Financial
        Finance
        FinanceProcess
        ClinicEOD
        Clinic
        VendorEOD
        VendorManagement
        VendorProcessFlow
        SecurityEOD
        Security
        SecurityProcess
        EBT
        EBTBatchProcess
        MedicaidBilling
        Reporting
        VoucherGeneration
        ClinicProcess
    End Enum
End Namespace
