' Holds the validation texts for recording reserves and encumbrances, one for each required input
' such as description, tracking number, obligation date, amount and encumbrance method. It also
' has a chart of accounts mismatch text and two save confirmations. Each member is a Shared
' ReadOnly property returning a literal under StringTable.Finance.ReservesAndEncumbrances.
Partial Public Class StringTable
    Partial Public Class Finance

        Public Class ReservesAndEncumbrances
            Public Class ValidationErrorMessages
                ''' <summary>
                ''' Each No...Provided message covers one missing input, so a form with several
                ''' blanks can report each field separately.
                ''' </summary>
                Public Shared ReadOnly Property NoDescriptionProvided As String
                    Get
                        Return "A Description Must Be Provided."
                    End Get
                End Property
                Public Shared ReadOnly Property NoTrackingNumberProvided As String
                    Get
                        Return "A Tracking Number Must Be Provided."
                    End Get
                End Property
                Public Shared ReadOnly Property NoObligationDateProvided As String
                    Get
                        Return "A Obligation Date Must Be Provided."
                    End Get
                End Property
                Public Shared ReadOnly Property NoAmountProvided As String
                    Get
                        Return "An Amount Must Be Provided."
                    End Get
                End Property
                Public Shared ReadOnly Property NoEncumbranceMethodProvided As String
                    Get
                        Return "An Ecumbrance Method Must Be Provided."
                    End Get
                End Property

                ''' <summary>
                ''' Shares its property name with
                ''' AllocateTransaction.ValidationErrorMessages.NoLevelInfo, but the texts differ;
                ''' the full nested path decides which one a caller gets.
                ''' </summary>
                Public Shared ReadOnly Property NoLevelInfo As String
                    Get
                        Return "The selections do not match an existing Chart of Accounts entry."
                    End Get
                End Property
            End Class

            Public Class InformationMessages
                ''' <summary>
                ''' Encumbrance saves and reserve saves each have their own confirmation text.
                ''' </summary>
                Public Shared ReadOnly Property EncumbranceSavedSuccess As String
                    Get
                        Return "Encumbrance was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ReserveSavedSuccess As String
                    Get
                        Return "Reserve was saved successfully."
                    End Get
                End Property
            End Class

        End Class
    End Class
End Class
