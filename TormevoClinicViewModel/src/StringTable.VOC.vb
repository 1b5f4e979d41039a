' Supplies fixed text for out-of-state transfer work as Shared ReadOnly properties.
' ValidationErrorMessages covers delivery dates, and InformationalMessages covers printing,
' certification, saving and the transfer result. Each getter returns a literal with no shared
' state. VOCSuccess is a two-slot format pattern that is returned unfilled.
Partial Public Class StringTable

    Partial Class VOC

        Partial Class ValidationErrorMessages

            Public Shared ReadOnly Property ExpectedDeliveryDateRequired() As String
                Get
                    Return "Expected Delivery Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ActualDeliveryDateRequired() As String
                Get
                    Return "Actual Delivery Date is a required field."
                End Get
            End Property

            Public Shared ReadOnly Property ActualDeliveryDateIsFuture() As String
                Get
                    Return "Actual Delivery Date cannot be a future date."
                End Get
            End Property

            ''' <summary>
            ''' The text forbids a past Expected Delivery Date, the reverse of the Actual Delivery
            ''' Date rule above, which forbids a future one. As worded, today is allowed for both.
            ''' </summary>
            Public Shared ReadOnly Property ExpectedDeliveryDateIsFuture() As String
                Get
                    Return "Expected Delivery Date cannot be a past date."
                End Get
            End Property

        End Class

        Partial Class InformationalMessages

            Public Shared ReadOnly Property PrintConfirmation() As String
                Get
                    Return "Out of state transfer information has been printed. Do you want to print another copy?"
                End Get
            End Property

            Public Shared ReadOnly Property CertificationRequiredMessage() As String
                Get
                    Return "At least one Participant in the family needs to be certified to print VOC."
                End Get
            End Property

            Public Shared ReadOnly Property HasBeenCertified() As String
                Get
                    Return "This individual has been certified."
                End Get
            End Property

            Public Shared ReadOnly Property SaveSuccess() As String
                Get
                    Return "VOC was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' {0} and {1} are filled in order. For example, String.Format(VOCSuccess, "Two
            ''' participants", "Central") gives "Two participants successfully transferred from out
            ''' of state into Central clinic."
            ''' </summary>
            Public Shared ReadOnly Property VOCSuccess() As String
                Get
                    Return "{0} successfully transferred from out of state into {1} clinic."
                End Get
            End Property

        End Class

    End Class

End Class
