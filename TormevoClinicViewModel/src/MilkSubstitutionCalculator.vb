' Tracks, for one prescription, how much of the milk, egg and juice allowance is prescribed
' directly, how much is used up by substituted foods, and what is left. The constructors fix the
' totals and starting prescribed amounts, then call Calculate to derive the remaining amounts.
' Update recomputes the prescribed and substitution figures from the prescription lines and ends
' by calling Calculate again. InvalidTotal and TotalAllowedString choose a milk substitution limit
' from SystemConfiguration by the same branching, one to test it and one to display it. The
' private setters raise PropertyChanged, so bound views refresh whenever Update or Calculate
' assigns a value.
Imports Tormevo.Model
Imports Tormevo.Framework.UIDialogServiceRef

Public Class MilkSubstitutionCalculator
    Inherits ViewModelBase
    ''' <summary>
    ''' Milk state: the total comes from the food's MaximumQuantity, and the rest is recomputed by
    ''' Update and Calculate.
    ''' </summary>
    Dim m_TotalMilkAvailable, m_MilkPrescribed, m_MilkSubstitution, m_MilkRemaining As Decimal
    Dim m_DefaultMilkPrescriptionID As Integer
    Dim m_UOM As String

    ''' <summary>
    ''' Egg state, laid out like the milk fields. Tofu can move part of its substitution from milk
    ''' to egg here.
    ''' </summary>
    Dim m_TotalEggAvailable, m_EggPrescribed, m_EggSubstitution, m_EggRemaining As Decimal
    Dim m_DefaultEggPrescriptionID As Integer
    Dim m_EggUOM As String

    ''' <summary>
    ''' Juice state. Here the substitution is a cash-value amount taken from non-juice items, not a
    ''' food volume.
    ''' </summary>
    Dim m_TotalJuiceAvailable, m_JuicePrescribed, m_JuiceSubstitution, m_JuiceRemaining As Decimal
    Dim m_DefaultJuicePrescriptionID As Integer
    Dim m_JuiceUOM As String
    ''' <summary>
    ''' Set directly by Update, not through the property, so setting it raises no change
    ''' notification.
    ''' </summary>
    Dim m_MaxCVBForJuice As Decimal
    ''' <summary>
    ''' Taken only from the milk food. It selects the milk substitution limit in InvalidTotal and
    ''' TotalAllowedString.
    ''' </summary>
    Dim m_FoodClassification As FoodClassification

    Public Sub New(ByVal DefaultMilkPrescription As Food,
                   ByVal DefaultEggPrescription As Food,
                   ByVal DefaultJuicePrescription As Food)
        ' Each food's MaximumQuantity becomes the total available and its InitialQuantity becomes
        ' the starting prescribed amount. All three Food arguments are dereferenced, so none may
        ' be Nothing.
        Me.New(DefaultMilkPrescription.FoodSubcategoryID,
               DefaultMilkPrescription.MaximumQuantity,
               DefaultMilkPrescription.InitialQuantity,
               DefaultMilkPrescription.GetFoodSubcategory().UnitOfMeasure.Name,
               DefaultMilkPrescription.GetFoodClassification(),
               DefaultEggPrescription.FoodSubcategoryID,
               DefaultEggPrescription.MaximumQuantity,
               DefaultEggPrescription.InitialQuantity,
               DefaultEggPrescription.GetFoodSubcategory().UnitOfMeasure.Name,
               DefaultJuicePrescription.FoodSubcategoryID,
               DefaultJuicePrescription.MaximumQuantity,
               DefaultJuicePrescription.InitialQuantity,
               DefaultJuicePrescription.GetFoodSubcategory().UnitOfMeasure.Name)
    End Sub


    Sub New(ByVal DefaultMilkPrescriptionID As Integer,
            ByVal TotalMilkAvailable As Decimal,
            ByVal MilkPrescribed As Decimal,
            ByVal UOM As String,
            ByVal FoodClassification As FoodClassification,
            ByVal DefaultEggPrescriptionID As Integer,
            ByVal TotalEggAvailable As Decimal,
            ByVal EggPrescribed As Decimal,
            ByVal EggUOM As String,
            ByVal DefaultJuicePrescriptionID As Integer,
            ByVal TotalJuiceAvailable As Decimal,
            ByVal JuicePrescribed As Decimal,
            ByVal JuiceUOM As String)
        ' The substitution fields are still zero here, so the Calculate call below gives remaining
        ' = total - prescribed. For example, 4 available and 3 prescribed leaves 1.
        m_DefaultMilkPrescriptionID = DefaultMilkPrescriptionID
        m_TotalMilkAvailable = TotalMilkAvailable
        m_MilkPrescribed = MilkPrescribed
        m_UOM = UOM

        m_DefaultEggPrescriptionID = DefaultEggPrescriptionID
        m_TotalEggAvailable = TotalEggAvailable
        m_EggPrescribed = EggPrescribed
        m_EggUOM = EggUOM

        m_DefaultJuicePrescriptionID = DefaultJuicePrescriptionID
        m_TotalJuiceAvailable = TotalJuiceAvailable
        m_JuicePrescribed = JuicePrescribed
        m_JuiceUOM = JuiceUOM
        m_FoodClassification = FoodClassification

        'Calculate Remaining and Substitution
        Calculate()
    End Sub

    Public ReadOnly Property DefaultMilkPrescriptionID As Integer
        Get
            Return m_DefaultMilkPrescriptionID
        End Get
    End Property

    Public ReadOnly Property TotalMilkAvailable As Decimal
        Get
            Return m_TotalMilkAvailable
        End Get
    End Property

    ''' <summary>
    ''' The setter is private, so only Update changes this value after construction. Each assignment
    ''' notifies the view.
    ''' </summary>
    Public Property MilkPrescribed As Decimal
        Get
            Return m_MilkPrescribed
        End Get
        Private Set(value As Decimal)
            m_MilkPrescribed = value
            RaisePropertyChanged("MilkPrescribed")
        End Set
    End Property

    Public Property MilkSubstitution As Decimal
        Get
            Return m_MilkSubstitution
        End Get
        Private Set(value As Decimal)
            m_MilkSubstitution = value
            RaisePropertyChanged("MilkSubstitution")
        End Set
    End Property

    Public Property MilkRemaining As Decimal
        Get
            Return m_MilkRemaining
        End Get
        Private Set(value As Decimal)
            m_MilkRemaining = value
            RaisePropertyChanged("MilkRemaining")
        End Set
    End Property

    Public Property UOM As String
        Get
            Return m_UOM
        End Get
        Private Set(value As String)
            m_UOM = value
            RaisePropertyChanged("UOM")
        End Set
    End Property


    Public ReadOnly Property TotalEggAvailable As Decimal
        Get
            Return m_TotalEggAvailable
        End Get
    End Property

    Public Property EggPrescribed As Decimal
        Get
            Return m_EggPrescribed
        End Get
        Private Set(value As Decimal)
            m_EggPrescribed = value
            RaisePropertyChanged("EggPrescribed")
        End Set
    End Property

    Public Property EggSubstitution As Decimal
        Get
            Return m_EggSubstitution
        End Get
        Private Set(value As Decimal)
            m_EggSubstitution = value
            RaisePropertyChanged("EggSubstitution")
        End Set
    End Property

    Public Property EggRemaining As Decimal
        Get
            Return m_EggRemaining
        End Get
        Private Set(value As Decimal)
            m_EggRemaining = value
            RaisePropertyChanged("EggRemaining")
        End Set
    End Property

    Public Property EggUOM As String
        Get
            Return m_EggUOM
        End Get
        Private Set(value As String)
            m_EggUOM = value
            RaisePropertyChanged("EggUOM")
        End Set
    End Property

    Public ReadOnly Property TotalJuiceAvailable As Decimal
        Get
            Return m_TotalJuiceAvailable
        End Get
    End Property

    Public Property JuicePrescribed As Decimal
        Get
            Return m_JuicePrescribed
        End Get
        Private Set(value As Decimal)
            m_JuicePrescribed = value
            RaisePropertyChanged("JuicePrescribed")
        End Set
    End Property

    Public Property JuiceSubstitution As Decimal
        Get
            Return m_JuiceSubstitution
        End Get
        Private Set(value As Decimal)
            m_JuiceSubstitution = value
            RaisePropertyChanged("JuiceSubstitution")
        End Set
    End Property

    Public Property JuiceRemaining As Decimal
        Get
            Return m_JuiceRemaining
        End Get
        Private Set(value As Decimal)
            m_JuiceRemaining = value
            RaisePropertyChanged("JuiceRemaining")
        End Set
    End Property

    Private m_ShowJuice As Boolean
    Public Property ShowJuice As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            m_ShowJuice = value
            RaisePropertyChanged("ShowJuice")
        End Set
    End Property

    Public Property JuiceUOM As String
        Get
            Return m_JuiceUOM
        End Get
        Private Set(value As String)
            m_JuiceUOM = value
            RaisePropertyChanged("JuiceUOM")
        End Set
    End Property

    Public Property MaxCVBForJuice As Decimal
        Get
            Return m_MaxCVBForJuice
        End Get
        Set(value As Decimal)
            m_MaxCVBForJuice = value
        End Set
    End Property

    Public Function IsFoodPackageVII() As Boolean
    End Function

    ''' <summary>
    ''' Remaining = total - (prescribed + substitution), with no clamping. For example, 4 - (3 +
    ''' 1.5) = -0.5 when the allowance is exceeded. This must run after Update has set every
    ''' prescribed and substitution value.
    ''' </summary>
    Private Sub Calculate()
        MilkRemaining = TotalMilkAvailable - (MilkPrescribed + MilkSubstitution)
        EggRemaining = TotalEggAvailable - (EggPrescribed + EggSubstitution)
        JuiceRemaining = TotalJuiceAvailable - (JuicePrescribed + JuiceSubstitution)

        'Show juice when prescribed juice differs from the max for the package
        ShowJuice = (JuicePrescribed = TotalJuiceAvailable) = False
    End Sub

    ''' <summary>
    ''' Reads m_MilkSubstitution as set by the last Update, so call Update first. A limit is
    ''' exceeded only when the value is strictly greater, so a value equal to the limit passes.
    ''' </summary>
    Public Function InvalidTotal(ByVal Prescription As IList(Of FoodPrescriptionDetailHelper)) As Boolean
        'Blocking validation if some volume is prescribed against foods having milk substitution rate. (e.g. Rice Milk)
        If Prescription.Where(Function(_Item)
                                  Return (Not _Item.FoodSubcategory.IsMilk() _
                                         AndAlso _Item.FoodSubcategory.CanSubstituteForMilk) _
                                         And _Item.UseMedicalDocumentationQuantity
                              End Function).Any() Then
            Return False
        End If

        ' The Food Package VII limit is multiplied by 1.5 for the one-point-five classification.
        ' For example, a limit of 3 becomes 4.5.
        If m_FoodClassification.IsFoodPackageVII Then
            If m_FoodClassification.IsOnePointFive Then
                If m_MilkSubstitution > (SystemConfiguration.Current.MaxMilkSubstitutionFP7 * 1.5) Then
                    Return True
                End If
            Else
                If m_MilkSubstitution > SystemConfiguration.Current.MaxMilkSubstitutionFP7 Then
                    Return True
                End If
            End If
        Else
            ' Age category IDs 5 and 6 select the C1 and C25 limits. Every other ID falls through
            ' to the women's limit. Keep this branching identical to TotalAllowedString.
            If m_FoodClassification.ctFoodAgeCategoryID = 5 Then
                If m_MilkSubstitution > SystemConfiguration.Current.MaxMilkSubstitutionC1 Then
                    Return True
                End If
            ElseIf m_FoodClassification.ctFoodAgeCategoryID = 6 Then
                If m_MilkSubstitution > SystemConfiguration.Current.MaxMilkSubstitutionC25 Then
                    Return True
                End If
            Else
                If m_MilkSubstitution > SystemConfiguration.Current.MaxMilkSubstitutionWomen Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the limit text shown to the user. It mirrors the branches of InvalidTotal exactly, so
    ''' a change to one needs the same change in the other.
    ''' </summary>
    Public Function TotalAllowedString() As String
        If m_FoodClassification.IsFoodPackageVII Then
            If m_FoodClassification.IsOnePointFive Then
                Return (SystemConfiguration.Current.MaxMilkSubstitutionFP7 * 1.5) & " gallons."
            Else
                Return SystemConfiguration.Current.MaxMilkSubstitutionFP7 & " gallons."
            End If
        Else
            If m_FoodClassification.ctFoodAgeCategoryID = 5 Then
                Return SystemConfiguration.Current.MaxMilkSubstitutionC1 & " gallons."
            ElseIf m_FoodClassification.ctFoodAgeCategoryID = 6 Then
                Return SystemConfiguration.Current.MaxMilkSubstitutionC25 & " gallons."
            Else
                Return SystemConfiguration.Current.MaxMilkSubstitutionWomen & " gallon(s)."
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebuilds every prescribed and substitution figure from scratch from the given lines, then
    ''' refreshes the remaining amounts. Tofu is first counted in full toward both milk and egg, and
    ''' then its egg share is limited to the room left for egg.
    ''' </summary>
    Public Sub Update(ByVal Prescription As IList(Of FoodPrescriptionDetailHelper))
        'Reset if Tofu is prescribed
        Dim tofuRate = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsTofu()) _
                .Select(Function(_Item) _Item.FoodSubcategory.MilkSubstitutionRate).FirstOrDefault()
        ' The milk-equivalent volume from all tofu lines, quantity times milk rate. This part of
        ' MilkSubstitution is the part that may be reduced below.
        Dim tofuVolumeOfMilkPrescribed = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsTofu()) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity * _Item.FoodSubcategory.MilkSubstitutionRate)

        'Reset if Tofu is prescribed
        Dim tofuRateForEgg = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsTofu()) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity * _Item.FoodSubcategory.EggSubstitutionRate)
        ' This sums over every non-tofu line, with no CanSubstituteForEgg filter. It sets how much
        ' egg room is left for tofu.
        Dim nonTofuEggSubs = Prescription.Where(Function(_Item) Not _Item.FoodSubcategory.IsTofu()) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity * _Item.FoodSubcategory.EggSubstitutionRate)
        Dim maxTofuForPackage = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsTofu()) _
                .Select(Function(_Item) _Item.Food.MaximumQuantity).FirstOrDefault()
        ' This is computed the same way as EggPrescribed further down. It is compared with the
        ' package maximum summed from the egg foods.
        Dim currentPrescribedEgg = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsEgg()) _
                                                    .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity)
        Dim maxEggForPackage = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsEgg()) _
                                                   .Sum(Function(_Item) _Item.Food.MaximumQuantity)

        ' All sums below use Enumerable.Sum, so an empty prescription gives zero for each figure.
        MilkPrescribed = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsMilk()).Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity)
        MilkSubstitution = Prescription.Where(Function(_Item) Not _Item.FoodSubcategory.IsMilk() _
                                                      AndAlso _Item.FoodSubcategory.CanSubstituteForMilk) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity * _Item.FoodSubcategory.MilkSubstitutionRate)

        EggPrescribed = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsEgg()).Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity)
        EggSubstitution = Prescription.Where(Function(_Item) Not _Item.FoodSubcategory.IsEgg() _
                                                     AndAlso _Item.FoodSubcategory.CanSubstituteForEgg) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity * _Item.FoodSubcategory.EggSubstitutionRate)

        'Adjust Egg Substitution before it is used in milk substitution calculation
        Dim remainingMilkSubs As Decimal = MilkSubstitution - tofuVolumeOfMilkPrescribed

        Dim remainingEggSubs As Decimal = EggSubstitution - tofuRateForEgg

        ' Tofu counts toward egg only while egg room is left, tofu has an egg value, and
        ' prescribed eggs are below the package maximum. Otherwise its egg share is dropped and
        ' all of it stays in milk.
        If (TotalEggAvailable > (EggPrescribed + nonTofuEggSubs)) And
                    tofuRateForEgg > Decimal.Zero And
                    currentPrescribedEgg < maxEggForPackage Then

            Dim eggSubsCopy = tofuRateForEgg
            ' Trace: total egg 2, prescribed egg 1, no other egg substitutes, tofu egg value 3.
            ' The room is 2 - 1 = 1, which is below 3, so 1 egg is moved. With a milk rate of 0.25
            ' and a tofu milk volume of 0.25, the milk volume becomes 0.25 - 0.25 * 1 = 0.
            tofuRateForEgg = (TotalEggAvailable - (EggPrescribed + nonTofuEggSubs))
            If tofuRateForEgg > eggSubsCopy Then
                tofuRateForEgg = eggSubsCopy
            End If

            tofuVolumeOfMilkPrescribed = tofuVolumeOfMilkPrescribed - (tofuRate * tofuRateForEgg)
        Else
            tofuRateForEgg = 0
        End If

        ' Puts the non-tofu parts back together with the rebalanced tofu parts. In the trace
        ' above, EggSubstitution becomes 0 + 1 = 1.
        MilkSubstitution = remainingMilkSubs + tofuVolumeOfMilkPrescribed
        EggSubstitution = remainingEggSubs + tofuRateForEgg

        JuicePrescribed = Prescription.Where(Function(_Item) _Item.FoodSubcategory.IsJuice()) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity)

        'Max prescribable CVB for Juice
        Dim helpers = Prescription.Where(Function(_item) Not _item.FoodSubcategory.IsJuice And _item.FoodSubcategory.CanSubstituteForCash) _
                 .Select(Function(_item) _item).FirstOrDefault()
        Dim juiceRemain = m_TotalJuiceAvailable - JuicePrescribed
        Dim cvbForJuiceDeduction = Decimal.Zero
        If helpers IsNot Nothing Then
            ' Only the first non-juice item that can substitute for cash is used; without a
            ' medical documentation quantity it contributes no deduction.
            cvbForJuiceDeduction = helpers.MedicalDocumentationQuantity.GetValueOrDefault() * helpers.FoodSubcategory.CashSubstitutionRate
            ' The juice left, divided by that line's cash rate and rounded to 2 places. For
            ' example, 10 left at a rate of 4 gives 2.5.
            m_MaxCVBForJuice = Math.Round((juiceRemain / helpers.FoodSubcategory.CashSubstitutionRate), 2)
        Else
            m_MaxCVBForJuice = Decimal.Zero
        End If

        'Exclude juice from CVB Substitution
        JuiceSubstitution = Prescription.Where(Function(_Item) Not _Item.FoodSubcategory.IsJuice() _
                                                     AndAlso _Item.FoodSubcategory.CanSubstituteForCash) _
                .Sum(Function(_Item) _Item.FoodPrescriptionDetail.Quantity * _Item.FoodSubcategory.CashSubstitutionRate)


        ' The result is floored at zero. For example, 12 - 4 gives 8, but a deduction of 15 gives
        ' 0.
        If JuiceSubstitution > cvbForJuiceDeduction Then
            JuiceSubstitution = JuiceSubstitution - cvbForJuiceDeduction
        Else
            JuiceSubstitution = New Decimal(0)
        End If


        ' This runs last so that the remaining amounts use the figures just computed rather than
        ' those from the constructor.
        Calculate()
    End Sub

End Class
