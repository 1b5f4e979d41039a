Imports Tormevo.Framework
Imports Tormevo.Model

Public Class VendorFoodInstrumentDetail : Inherits ViewModelBase

    ''' <summary>
    ''' Backing value for Quantity, which EditQuantity also reads and writes, so the two properties
    ''' always show the same text.
    ''' </summary>
    Private m_Quantity As String

    Public Event OnMilkSubstitution()

    Private m_FoodInstrumentDetail As FoodInstrumentDetail

    Public Property FoodInstrumentDetail() As FoodInstrumentDetail
        Get
            Return m_FoodInstrumentDetail
        End Get
        Set(ByVal value As FoodInstrumentDetail)
            m_FoodInstrumentDetail = value
        End Set
    End Property

    ''' <summary>
    ''' Needs FoodInstrumentDetail, its subcategory and its category set before this is read.
    ''' </summary>
    Public ReadOnly Property FoodCategory() As String
        Get
            Return m_FoodInstrumentDetail.FoodSubcategory.FoodCategory.Description
        End Get
    End Property

    Public Property MaximumQuantityDisplayValue As String

    Public Property Quantity() As String
        Get
            Return m_Quantity
        End Get
        Set(ByVal value As String)
            m_Quantity = value

            RaisePropertyChanged("Quantity")
        End Set
    End Property

    Public Property EditQuantity() As String
        Get
            Return Quantity
        End Get
        Set(ByVal value As String)
            ' For a formula subcategory, non-empty input is cut at its first dot, so "12.5"
            ' becomes "12" and ".5" becomes empty. FoodInstrumentDetail and its subcategory must
            ' be set before a non-empty value arrives.
            If value.IsNotEmpty AndAlso FoodInstrumentDetail.FoodSubcategory.IsFormula Then
                If value.IndexOf(".") = 0 Then
                    value = String.Empty
                ElseIf value.IndexOf(".") > 0 Then
                    value = value.Substring(0, value.IndexOf("."))
                End If
            End If
            ' Going through Quantity raises its change notification before EditQuantity's own, so
            ' bindings to either property refresh.
            Quantity = value
            'THE ABILITY TO ENTER A FU . IN THE COLLECTION GRID :: Set method of the EditQantity
            If FoodPrescription.CanSubstituteForMilk(m_FoodInstrumentDetail.FoodSubcategory) Then
                RaiseEvent OnMilkSubstitution()
            End If

            RaisePropertyChanged("EditQuantity")
        End Set
    End Property

    ''' <summary>
    ''' Unlike Quantity, SerialNumber raises no change notification when assigned.
    ''' </summary>
    Private m_SerialNumber As Decimal = 0D

    Public Property SerialNumber As Decimal
        Get
            Return m_SerialNumber
        End Get
        Set(ByVal value As Decimal)
            m_SerialNumber = value
        End Set
    End Property

End Class
