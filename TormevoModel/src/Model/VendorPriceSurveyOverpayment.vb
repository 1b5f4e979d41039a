Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Price Survey Overpayment record, as the view models read it.
    ''' </summary>
    Public Class VendorPriceSurveyOverpayment
        Inherits ModelBase

        Public Property Vendor As Vendor
        Public Property Communication As String
        Public Property FoodInstrumentOverpaymentList As List(Of FoodInstrumentOverpayment)
        Public Property Email As Boolean
        Public Property Print As Boolean
        Public Property Overpayment As Decimal?
        Public Property ParentEmailAddress As String
        Public Property ContactEmailAddress As String
        Public Property ctCommunicationPreferenceID As Integer
        Public Property MailingAddress2 As Address
        Public Property ParentAddress2 As Address
        Public Property WicID As String
        Public Property Parent As String
        Public Property Name As String
        Public Property StatusDisplay As String
        Public Property MailingAddress1 As Address
        Public Property MailingCity As String
        Public Property MailingStateAbbreviation As String
        Public Property MailingZipCode As ZipCode
        Public Property ParentAddress1 As Address
        Public Property ParentCity As String
        Public Property ParentMailingStateAbbreviation As String
        Public Property ParentZipCode As ZipCode

        ''' <summary>True when the vendor (or its parent) has an e-mail address to send the overpayment notice to.</summary>
        Public ReadOnly Property EmailEnabled As Boolean
            Get
                Return Not String.IsNullOrEmpty(ContactEmailAddress) OrElse Not String.IsNullOrEmpty(ParentEmailAddress)
            End Get
        End Property

        ''' <summary>True when the vendor (or its parent) has a mailing address to print the overpayment notice for.</summary>
        Public ReadOnly Property PrintEnabled As Boolean
            Get
                Return MailingAddress1 IsNot Nothing OrElse ParentAddress1 IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The vendors overpaid for food instruments paid from StartDate through EndDate (either end
        ''' open when Nothing): each with its overpaid food instruments and the total overpaid.
        ''' </summary>
        Public Shared Function GetVendorFoodInstrumentOverpayment(StartDate As Date?, EndDate As Date?) As List(Of VendorPriceSurveyOverpayment)
            Return DataServicesFactory.GetVendorDataservice().GetVendorFoodInstrumentOverpayments(StartDate, EndDate)
        End Function
    End Class
End Namespace
