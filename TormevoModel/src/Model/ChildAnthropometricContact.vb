Namespace Tormevo.Model

    ''' <summary>
    ''' A child's height and weight contact; the birth measurement is shown as one too.
    ''' </summary>
    Public Class ChildAnthropometricContact
        Inherits AnthropometricContact

        ''' <summary>The child measured.</summary>
        Public Property ChildID As Integer
        Public Property MeasurementDate As Date
        Public Property ContactDate As Date
        ''' <summary>The length was measured lying down.</summary>
        Public Property IsLengthRecumbent As Boolean
        Public Property HeadCircumferenceInCentimeters As Decimal?
        Public Property lkHeightWeightDeferredReasonID As Integer?
        Public Property ScannedDocuments As New List(Of ScannedDocument)

        ''' <summary>The weight in grams (0 when there is none); setting it sets the weight.</summary>
        Public Property WeightInGrams As Decimal
            Get
                Return If(Weight Is Nothing, 0D, Weight.TotalWeightInGrams)
            End Get
            Set(value As Decimal)
                Weight = New Weight(MeasurementType.Metric, 0D, value)
            End Set
        End Property

        ''' <summary>The height in centimeters (0 when there is none); setting it sets the height.</summary>
        Public Property HeightInCentimeters As Decimal
            Get
                Return If(Height Is Nothing, 0D, Height.TotalCentimeters)
            End Get
            Set(value As Decimal)
                Height = New Length(MeasurementType.Metric, value)
            End Set
        End Property

        ''' <summary>The head circumference field shows when the system configuration requires it.</summary>
        Public Shared ReadOnly Property IsChildHCControlVisible As Boolean
            Get
                Return SystemConfiguration.Current IsNot Nothing AndAlso SystemConfiguration.Current.IsChildHCControlRequired
            End Get
        End Property

        ''' <summary>The birth weight (grams) recorded on the child's pregnancy outcome; Nothing when there is none.</summary>
        Public ReadOnly Property BirthWeightInGrams As Decimal?
            Get
                Dim outcome As PregnancyOutcome = BirthOutcome()
                Return If(outcome Is Nothing, Nothing, outcome.BirthWeightInGrams)
            End Get
        End Property

        ''' <summary>The birth length (centimeters) recorded on the child's pregnancy outcome; Nothing when there is none.</summary>
        Public ReadOnly Property BirthLengthInCentimeters As Decimal?
            Get
                Dim outcome As PregnancyOutcome = BirthOutcome()
                Return If(outcome Is Nothing, Nothing, outcome.BirthLengthInCentimeters)
            End Get
        End Property

        Private Function BirthOutcome() As PregnancyOutcome
            If ChildID <= 0 Then Return Nothing
            Dim found As Child = Child.LoadChild(ChildID)
            Return If(found Is Nothing, Nothing, found.PregnancyOutcome)
        End Function

    End Class

End Namespace
