Namespace Tormevo.Model

    ' Permission codes (AppPermission.Code) that the participant screens name through Tormevo.Model,
    ' numbered from 975601 on, a hundred to an enum, after the codes of Security.vb.

    ''' <summary>Checked by IncomeHistoryItemVM (the income contact's scanned documents).</summary>
    Public Enum UserPermission
        ViewScans = 975601
    End Enum

    ''' <summary>Checked by FamilyWorkflowState (the agencies and clinics whose family workflow the user may view).</summary>
    Public Enum AppPermissionCode
        ViewFamilyWorkflowState = 975701
    End Enum

    ''' <summary>
    ''' Staff education statuses (StaffEducationStatusID, the IDs of the StaffEducationStatus lookup).
    ''' Lookup names them as values; the constants give the same IDs as numbers.
    ''' </summary>
    Public NotInheritable Class StaffEducationStatus

        Private Sub New()
        End Sub

        Public Enum Lookup
            PendingApproval = 1
            Approved = 2
            Denied = 3
            InformationRequested = 4
        End Enum

        Public Const PendingApproval As Integer = Lookup.PendingApproval
        Public Const Approved As Integer = Lookup.Approved
        Public Const Denied As Integer = Lookup.Denied
        Public Const InformationRequested As Integer = Lookup.InformationRequested

    End Class

End Namespace

Namespace Tormevo.Model.CurrentApplication

    ''' <summary>The functions the finance screens check access to, by their permission codes.</summary>
    Public Enum FunctionTypes
        ''' <summary>Other income (SearchOtherIncome, ManageOtherIncome): the code of Security.SecuredNodeEnum.AccessOtherIncome.</summary>
        ManageOtherIncome = Security.SecuredNodeEnum.AccessOtherIncome
    End Enum

    ''' <summary>The signed-in user's access to a function: 1 view, 2 update (AppUser's level for the code).</summary>
    Public NotInheritable Class SecurityManager

        Private Sub New()
        End Sub

        ''' <summary>True when the user may view or update the function and the business rule allows it.</summary>
        Public Shared Function HasAccess(permissionCode As Integer, Optional businessLogicValue As Boolean = True) As Boolean
            Return Security.SecurityManager.HasAccess(permissionCode, businessLogicValue)
        End Function

        ''' <summary>True when the user may update the function (level 2) and the business rule allows it.</summary>
        Public Shared Function HasUpdateAccess(permissionCode As Integer, Optional businessLogicValue As Boolean = True) As Boolean
            Return AppUser.GetAccessLevelByAppPermissionCode(permissionCode) = 2 AndAlso businessLogicValue
        End Function

    End Class

End Namespace
