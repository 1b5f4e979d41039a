' Supplies the validation and save-result texts for allocating funds to a grant. FundAllocation
' and its ValidationErrorMessages are Partial, so other declarations may add members to them. Each
' member is a Shared ReadOnly property returning a literal.
Partial Public Class StringTable
    Partial Public Class Finance
        Partial Public Class FundAllocation
            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' The stated rule allows equality: an allocation of 500 against a fund total of
                ''' 500 does not get this text, while 501 does.
                ''' </summary>
                Public Shared ReadOnly Property InvalidFundAllocation As String
                    Get
                        Return "Fund Allocated should be less than or equal to Fund Total."
                    End Get
                End Property
                Public Shared ReadOnly Property NoFundAllocation As String
                    Get
                        Return "Grant needs to be funded."
                    End Get
                End Property
            End Class
            Public Class InformationMessages
                Public Shared ReadOnly Property FundAllocationSaveSuccess As String
                    Get
                        Return "Fund Allocation Saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property FundAllocationSaveFail As String
                    Get
                        Return "Fund Allocation Save Failed."
                    End Get
                End Property

            End Class

        End Class
    End Class
End Class
