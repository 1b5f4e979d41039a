Namespace Tormevo.Model

    ''' <summary>
    ''' Formula supplier record, as the view models read it.
    ''' </summary>
    Public Class FormulaSupplier
        Inherits ModelBase

        Public Property Fax As Object
        Public Property IsActive As Boolean?
        Public Property IsAddressRequired As Boolean
        Public Property Name As String
        Public Property OfficeEmailAddress As String

        Public Property Phone As Phone
        Public Property Address As Address
        Public Property MailingAddressID As Integer?
    End Class

End Namespace
