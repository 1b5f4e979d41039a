' Supplies two fixed validation texts for ID card issuance, for a missing card number and an
' unselected family member, as Shared ReadOnly properties.
Partial Public Class StringTable
    Partial Class IDCardIssuance
#Region "IDCardIssuance ValidationErrorMessages" 
        Public Shared ReadOnly Property CardNumberRequired() As String

            Get
                Return "Card Number is a required field."

            End Get
        End Property

        Public Shared ReadOnly Property FamilyMemberRequired() As String

            Get
                Return "Please select a Family Member."

            End Get
        End Property

#End Region
    End Class


End Class
