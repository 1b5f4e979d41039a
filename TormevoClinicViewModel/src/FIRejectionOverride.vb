' View model for a payment-override form: it offers the configured override reasons and holds the
' debit/credit choice, an amount and comments. Every editable setter marks the page dirty and
' raises a property change so bound controls refresh. Choosing a reason decides whether an amount
' is flagged as required, and raises OverrideReasonchanged. Validate keeps one set of errors per
' property. CheckPreSaveValidation pushes fields the user never touched back through their setters
' so that they are checked before saving.
Imports Tormevo.Framework
Imports Tormevo.Framework.ModelSystem
Imports System.Transactions
Imports Tormevo.Model
Imports Tormevo.Model.Transactions
Imports System.Linq
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.ViewModel
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports CQ = Tormevo.Framework.Commands
Imports Tormevo.Framework.Threading
Imports Tormevo.Common.ServiceClient
Imports Tormevo.Common.WebServices
Imports Tormevo.Framework.Security
Imports System.Web

Public Class FIRejectionOverride
    Inherits ViewModelBase

#Region "Member Variables"

    Dim m_OverrideReasons As IList(Of Model.Lookup.FIOverridePaymentReason)
    Dim m_DebitSelected As Boolean
    Dim m_CreditSelected As Boolean
    Dim m_Amount As Decimal
    Dim m_Comments As String
    Private m_ReasonSelected As Tormevo.Model.Lookup.FIOverridePaymentReason

#End Region

#Region "Events"
    Public Event OverrideReasonchanged()
#End Region

#Region "Constructor"

    Public Sub New()
        'initialize validation
        ClearAllValidationErrors()

        'load override reasons
        OverrideReasons = Model.Configuration.Current.FIOverridePaymentReasons
        DebitSelected = True
        ' Setting DebitSelected just above marks the page dirty through its setter, so the flag is
        ' reset here; a freshly opened form then starts clean.
        PageIsDirty = False
        IsAmountRequired = False
    End Sub

#End Region

    Public Property IsAmountRequired As Boolean
        Get
            Return m_IsAmountRequired
        End Get
        Set(ByVal value As Boolean)
            m_IsAmountRequired = value
            RaisePropertyChanged("IsAmountRequired")
        End Set
    End Property
    Dim m_IsAmountRequired As Boolean

    Public Property OverrideReasons As IList(Of Model.Lookup.FIOverridePaymentReason)
        Get
            Return m_OverrideReasons
        End Get
        Set(ByVal value As IList(Of Model.Lookup.FIOverridePaymentReason))
            m_OverrideReasons = value
            RaisePropertyChanged("OverrideReasons")
        End Set
    End Property

    Public Property ReasonSelected As Model.Lookup.FIOverridePaymentReason
        Get
            Return m_ReasonSelected
        End Get
        Set(ByVal value As Model.Lookup.FIOverridePaymentReason)
            m_ReasonSelected = value
            If Not value Is Nothing Then
                ' A reason with ID 1 flags the amount as required. Any other reason clears the
                ' flag and re-runs Amount validation, so an error raised under the previous reason
                ' is recalculated.
                Select Case DirectCast(value, Tormevo.Model.ModelBase).ID
                    Case 1
                        IsAmountRequired = True
                    Case Else

                        IsAmountRequired = False
                        Validate("Amount")
                        RaisePropertyChanged("Amount")
                End Select
                ' The dirty flag and the event fire only for a non-null reason. A null reason
                ' still reaches the validation below, which records the missing-reason error.
                PageIsDirty = True
                RaiseEvent OverrideReasonchanged()
            End If


            Validate("ReasonSelected")
            RaisePropertyChanged("ReasonSelected")
        End Set
    End Property

    Public Property DebitSelected As Boolean
        Get
            Return m_DebitSelected
        End Get
        Set(ByVal value As Boolean)
            m_DebitSelected = value
            PageIsDirty = True
            RaisePropertyChanged("DebitSelected")
        End Set
    End Property

    Public Property CreditSelected As Boolean
        Get
            Return m_CreditSelected
        End Get
        Set(ByVal value As Boolean)
            m_CreditSelected = value
            PageIsDirty = True
            RaisePropertyChanged("CreditSelected")
        End Set
    End Property

    Public Property Amount As Decimal
        Get
            Return m_Amount
        End Get
        Set(ByVal value As Decimal)
            m_Amount = value
            Validate("Amount")
            PageIsDirty = True
            RaisePropertyChanged("Amount")
        End Set
    End Property


    Public Property Comments As String
        Get
            Return m_Comments
        End Get
        Set(ByVal value As String)
            m_Comments = value
            PageIsDirty = True
            RaisePropertyChanged("Comments")
        End Set
    End Property

#Region "Validation"

    ''' <summary>
    ''' Assigning a field to itself runs the property setter, which validates it. A non-null reason
    ''' also marks the page dirty and raises OverrideReasonchanged again.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Me.HasBeenValidated("ReasonSelected") = False Then
            Me.ReasonSelected = m_ReasonSelected
        End If

        If Me.HasBeenValidated("Amount") = False Then
            Me.Amount = m_Amount
        End If


    End Sub


    Public Sub Validate(propertyName As String)
        ' Clearing first means each call replaces this property's errors rather than adding to
        ' them.
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "ReasonSelected") Then
            If Me.ReasonSelected Is Nothing Then
                AddValidationError(propertyName, StringTable.FIOverridePayment.ValidationErrorMessages.ReasonSelected, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "Amount") Then
            ' The amount error applies only when a reason is chosen, its SelectVendor value is
            ' False and the amount is 0. For example, such a reason with Amount 0 records an
            ' error, while a reason whose SelectVendor is True never does.
            If Not ReasonSelected Is Nothing AndAlso ReasonSelected.SelectVendor.Value = False Then
                If (Amount = 0) Then
                    AddValidationError(propertyName, StringTable.FIOverridePayment.ValidationErrorMessages.Amount, MessageType.Erratum)
                End If
            End If

        Else
            ' Any name other than the two checked properties only hides the error summary.
            Me.IsValidationErrorSummaryVisible = False
        End If


    End Sub

#End Region

End Class
