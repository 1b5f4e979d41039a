Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Microsoft.Practices.Composite.Presentation.Events

''' <summary>
''' Parental BMI Control ViewModel
''' </summary>
Public Class ParentalBMIControl
    Inherits ViewModelBase

#Region " Measurement Object Declaration "

    '' Declare new objects for parental height dynamically gets changed when Standard Vs metric button has clicked
    Private m_TempParent1Height As Length, m_TempParent2Height As Length

    '' Declare new objects for parental weight dynamically gets changed when Standard Vs metric button has clicked
    Private m_TempParent1Weight As Weight, m_TempParent2Weight As Weight

    ''' <summary>
    ''' These are the cached fraction selections for each parent's standard height. The getters
    ''' fill them from the height when empty. The fraction setters refresh them from the rebuilt
    ''' Length and reset them to Nothing when the height is cleared.
    ''' </summary>
    Private m_Parent1HeightFractionStdValue As CustomValueCollectionItem, m_Parent2HeightFractionStdValue As CustomValueCollectionItem

#End Region

#Region " Properties "

    '' List of weight fractions
    Private m_AvailableWeightFractionStdValues As List(Of DictionaryEntry)

    ''' <summary>
    ''' Available fractional smallvalue list for weight as dictionary entry
    ''' </summary>
    ''' <value>List in dictionary entries</value>
    Public ReadOnly Property AvailableWeightFractionStdValues() As List(Of DictionaryEntry)

        Get

            ' The value comes straight from Weight.AvailableFractionWeightStdValues on every
            ' read.
            Return Weight.AvailableFractionWeightStdValues

        End Get

    End Property

#Region " Height "

    '' List of Fraction list that are currently available to be selected
    Private m_AvailableHeightFractionStdValues As New List(Of Lookup.CustomValueCollectionItem)

    ''' <summary>
    ''' Available fractional smallvalue list for height as customvaluecollectionitems
    ''' </summary>
    ''' <value>List of customvaluecollectionitems</value>
    Public ReadOnly Property AvailableHeightFractionStdValues() As List(Of CustomValueCollectionItem)

        Get

            ' The list is built once, on first read, and reused after that. ID and
            ' DisplayOrder both run 1, 2, 3 in the enumeration order of
            ' Length.AvailableFractionLengthStdValues. Each dictionary key becomes the item's
            ' Value and each dictionary value its Name, so lookups by a Length's fraction key
            ' compare against Value.
            If m_AvailableHeightFractionStdValues.Count = 0 Then

                Dim ID As Integer = 0

                For Each _dictionaryentryitem As DictionaryEntry In Length.AvailableFractionLengthStdValues

                    ' Incremented before use, so the first item gets ID 1, never 0.
                    ID += 1

                    m_AvailableHeightFractionStdValues.Add(New Lookup.CustomValueCollectionItem(New Model.Lookup.CustomValueCollectionItem With {.ID = ID, .Value = _dictionaryentryitem.Key, .Name = _dictionaryentryitem.Value, .DisplayOrder = ID}))

                Next

            End If

            Return m_AvailableHeightFractionStdValues

        End Get

    End Property

    ''' <summary>
    ''' Parent 1 Height
    ''' </summary>
    Public Property Parent1Height As Length

        Get

            Return m_TempParent1Height

        End Get

        Set(value As Length)

            ' The backing field is set before validating because ValidateHeight reads
            ' Parent1Height back through this property. Swapping the two lines would
            ' range-check the previous height instead of the new one.
            m_TempParent1Height = value

            ' A non-null height is range-checked, and ValidateHeight raises the change for
            ' Parent1HeightSmallValue itself. A null height skips the check, because
            ' ValidateHeight dereferences the height; it only drops the field's old messages
            ' and raises the change here so the bound box re-reads its now empty value.
            If Not value Is Nothing Then

                ValidateHeight("Parent1HeightSmallValue")

            Else

                ClearValidationErrors("Parent1HeightSmallValue")

                RaisePropertyChanged("Parent1HeightSmallValue")

            End If

        End Set

    End Property

    ''' <summary>
    ''' Parent 1 Height small value property
    ''' </summary>
    Public Property Parent1HeightSmallValue As Nullable(Of Decimal)

        Get

            '' Check for null property
            If Not IsNothing(Parent1Height) Then

                ' The unit flag is read at get time. The same Length is therefore shown as
                ' total inches in standard mode and total centimetres in metric, and a unit
                ' switch changes the display without rebuilding the object.
                If IsMeasurementStandard Then

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent1Height.TotalInches = 0 Then

                        Return Nothing

                    Else

                        Return Parent1Height.TotalInches

                    End If

                Else

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent1Height.Length = 0 Then

                        ' In metric mode the zero test reads Length while the value shown is
                        ' TotalCentimeters.
                        Return Nothing

                    Else

                        Return Parent1Height.TotalCentimeters

                    End If

                End If

            Else

                Return Nothing

            End If

        End Get

        Set(value As Nullable(Of Decimal))

            '' check for null value to make sure it has a value
            If value.HasValue Then

                '' Based on the measurement standard update the object
                If IsMeasurementStandard Then

                    '' Set the standard length property with the small value input
                    Parent1Height = New Length(MeasurementType.Standard, 0, CDec(value), CDec(If(Parent1HeightFractionStdValue Is Nothing, 0, Parent1HeightFractionStdValue.Value)))

                Else

                    ' Metric input is stored rounded to one decimal. Math.Round on a Decimal
                    ' rounds halves to even, so 172.46 becomes 172.5 and 172.45 becomes 172.4.
                    Parent1Height = New Length(MeasurementType.Metric, Math.Round(CDec(value), 1))

                End If

            Else

                ' An emptied box clears the height, and through the Parent1Height setter that
                ' also drops the field's messages. PageIsDirty is still set below, so clearing
                ' a value counts as an edit.
                Parent1Height = Nothing

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent1BMI")

        End Set

    End Property

    ''' <summary>
    ''' Parent 1 height fraction value
    ''' </summary>
    Public Property Parent1HeightFractionStdValue As CustomValueCollectionItem

        Get

            '' Fetch the parent1height model object smallvalue to get the fraction value
            '' Only get the fraction,do not set it. By setting the parent1height fraction,you're editing the data
            If m_Parent1HeightFractionStdValue Is Nothing Then

                ' The fraction is derived from the height only while the cache is empty. Once
                ' filled it is returned unchanged until the fraction setter refreshes or
                ' clears it. In metric mode nothing is derived, so a metric height leaves the
                ' cache as it was.
                If Not Parent1Height Is Nothing Then

                    '' default fraction values have been filtered out already
                    If IsMeasurementStandard Then

                        ' Matches the Length's InchFractions key against each item's Value.
                        ' With no match FirstOrDefault leaves the cache Nothing, so the next
                        ' read tries again.
                        m_Parent1HeightFractionStdValue = AvailableHeightFractionStdValues.Where(Function(item) item.Value.Equals(Parent1Height.InchFractions.Key)).FirstOrDefault()

                    End If

                Else

                    m_Parent1HeightFractionStdValue = Nothing

                End If

            End If

            Return m_Parent1HeightFractionStdValue

        End Get

        Set(value As CustomValueCollectionItem)

            '' Check whether the data is valid or not
            If Not value Is Nothing Then

                ' A fraction only changes a height that already has whole inches; choosing a
                ' fraction while the inch box is empty does not create a height. In metric
                ' mode the height is left as it is. A zero fraction with no inches clears the
                ' height just below.
                If Parent1HeightSmallValue.HasValue Then

                    '' Based on measurement standard, update the length object
                    If IsMeasurementStandard Then

                        '' Set the standard length property with the fraction value input
                        '' Although the SmallValue is null must set to zero to create a valid length
                        Parent1Height = New Length(MeasurementType.Standard, 0, If(Parent1HeightSmallValue IsNot Nothing, Parent1HeightSmallValue, 0), CDec(value.Value))

                    End If

                End If

                '' Set the data based on null value for fraction
                If CDec(value.Value) = 0 AndAlso Not Parent1HeightSmallValue.HasValue Then Parent1Height = Nothing

            Else

                ' Clearing the fraction keeps the inches and rebuilds the height without a
                ' fraction argument, so the Length constructor's default applies. The rebuilt
                ' height is always of MeasurementType.Standard. With no inches the height is
                ' cleared.
                If Parent1HeightSmallValue.HasValue Then

                    '' make sure to set the existing fractions to default
                    '' this condition set only for nullable value which pass nothing gets treated as default null
                    Parent1Height = New Length(MeasurementType.Standard, 0, If(Parent1HeightSmallValue IsNot Nothing, Parent1HeightSmallValue, 0))

                Else

                    Parent1Height = Nothing

                End If

            End If

            '' Update the fraction value based on the changed data
            If Not Parent1Height Is Nothing Then

                '' default fraction values have been filtered out already
                If IsMeasurementStandard Then

                    ' Refreshes the cache from the Length just built, so the getter returns
                    ' the fraction the model stored rather than the item passed in. A later
                    ' getter read then matches what BMI is computed from.
                    m_Parent1HeightFractionStdValue = AvailableHeightFractionStdValues.Where(Function(item) item.Value.Equals(Parent1Height.InchFractions.Key)).FirstOrDefault()

                End If

            Else

                m_Parent1HeightFractionStdValue = Nothing

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent1BMI")

        End Set

    End Property

#End Region

#Region " Weight "

    ''' <summary>
    ''' Parent 1 Weight
    ''' </summary>
    Public Property Parent1Weight As Weight

        Get

            Return m_TempParent1Weight

        End Get

        Set(value As Weight)

            ' The field is stored before ValidateWeight, which reads Parent1Weight back. The
            ' null branch skips validation because ValidateWeight dereferences the weight, and
            ' it raises the change itself so the box empties.
            m_TempParent1Weight = value

            If Not value Is Nothing Then

                ValidateWeight("Parent1WeightLargeValue")

            Else

                ClearValidationErrors("Parent1WeightLargeValue")

                RaisePropertyChanged("Parent1WeightLargeValue")

            End If

        End Set

    End Property

    ''' <summary>
    ''' Parent 1 Weight ounce property
    ''' </summary>
    Public Property Parent1WeightSmallValue As Nullable(Of Integer)

        Get

            '' Check for null
            If Not IsNothing(Parent1Weight) Then

                ' Standard mode shows the ounce part and metric the gram part. A zero part
                ' returns Nothing, so 10 lb 0 oz shows 10 in the pound box and leaves the
                ' ounce box empty.
                If IsMeasurementStandard Then

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent1Weight.Ounces = 0 Then

                        Return Nothing

                    Else

                        Return Parent1Weight.Ounces

                    End If

                Else

                    If Parent1Weight.Grams = 0 Then

                        Return Nothing

                    Else

                        Return Parent1Weight.Grams

                    End If

                End If

            Else

                Return Nothing

            End If

        End Get

        Set(value As Nullable(Of Integer))

            ' A new ounce entry is combined with the pounds and the ounce fraction read from
            ' the current Parent1Weight before that object is replaced, so both survive the
            ' edit. An empty pounds box counts as 0: entering 5 with no pounds builds 0 lb 5
            ' oz. In metric the entry is taken as whole grams beside the current kilograms,
            ' and no fraction is passed.
            If value.HasValue Then

                '' Based on measurement standard update the weight object
                If IsMeasurementStandard Then

                    '' Set the standard weight property with the ounce value input
                    Parent1Weight = New Weight(MeasurementType.Standard, If(Parent1WeightLargeValue Is Nothing, 0, Parent1WeightLargeValue), CDec(value), Parent1WeightFractionStdValue.Key)

                Else

                    '' Set the metric weight property with the gram value input
                    Parent1Weight = New Weight(MeasurementType.Metric, If(Parent1WeightLargeValue Is Nothing, 0, Parent1WeightLargeValue), CInt(value))

                End If

                '' Input of larger values in grams/Pounds only
            Else

                ' Clearing the ounce box keeps a weight only while the pound (or kilogram)
                ' part is above zero. The rebuilt weight has 0 in the small part and, in
                ' standard mode, still carries the selected fraction. With no positive large
                ' part the whole weight becomes Nothing, which also clears its messages and
                ' leaves BMI blank.
                If Parent1WeightLargeValue.HasValue AndAlso Parent1WeightLargeValue.Value > 0 Then

                    '' Based on measurement standard update the weight object
                    If IsMeasurementStandard Then

                        '' Set the standard weight property with the set small value null input
                        Parent1Weight = New Weight(MeasurementType.Standard, Parent1WeightLargeValue.Value, 0, Parent1WeightFractionStdValue.Key)

                    Else

                        '' Set the metric weight property with the set small value null input
                        Parent1Weight = New Weight(MeasurementType.Metric, Parent1WeightLargeValue.Value, 0)

                    End If

                Else

                    Parent1Weight = Nothing

                End If

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent1BMI")

        End Set

    End Property

    ''' <summary>
    ''' Parent 1 Weight pound property
    ''' </summary>
    Public Property Parent1WeightLargeValue As Nullable(Of Integer)

        Get

            '' Check for null property
            If Not IsNothing(Parent1Weight) Then

                ' Standard mode shows the pound part and metric the kilogram part. Both boxes
                ' read the same Weight, so 0 lb 12 oz leaves the pound box empty and shows 12
                ' ounces.
                If IsMeasurementStandard Then

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent1Weight.Pounds = 0 Then

                        Return Nothing

                    Else

                        Return Parent1Weight.Pounds

                    End If

                Else

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent1Weight.Kilograms = 0 Then

                        Return Nothing

                    Else

                        Return Parent1Weight.Kilograms

                    End If

                End If

            Else

                Return Nothing

            End If

        End Get

        Set(value As Nullable(Of Integer))

            '' Check for null value to make sure it has a value
            If value.HasValue Then

                '' Base3d on the Measurement standard change the unit to standard Vs metric
                If IsMeasurementStandard Then

                    '' Set the standard weight property with pound lagevalue
                    Parent1Weight = New Weight(MeasurementType.Standard, value.Value, If(Parent1WeightSmallValue Is Nothing, 0, Parent1WeightSmallValue), Parent1WeightFractionStdValue.Key)

                Else

                    '' Set the metric weight property with Kilogram value
                    Parent1Weight = New Weight(MeasurementType.Metric, value.Value, If(Parent1WeightSmallValue Is Nothing, 0, Parent1WeightSmallValue))

                End If

                '' Input of Small Values in Oz/grams only 
            Else

                ' Clearing the pound box keeps a weight only while the ounce (or gram) part is
                ' above zero, rebuilt as 0 in the large part. In standard mode the selected
                ' fraction is kept. Otherwise the weight becomes Nothing.
                If Parent1WeightSmallValue.HasValue AndAlso Parent1WeightSmallValue.Value > 0 Then

                    '' Base3d on the Measurement standard change the unit to standard Vs metric
                    If IsMeasurementStandard Then

                        '' Set the standard weight property with the set small value null input
                        Parent1Weight = New Weight(MeasurementType.Standard, 0, Parent1WeightSmallValue.Value, Parent1WeightFractionStdValue.Key)

                    Else

                        '' Set the metric weight property with the set small value null input
                        Parent1Weight = New Weight(MeasurementType.Metric, 0, Parent1WeightSmallValue.Value)

                    End If

                Else

                    Parent1Weight = Nothing

                End If

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            MyBase.RaisePropertyChanged("Parent1BMI")

        End Set

    End Property

    ''' <summary>
    ''' Parent 1 Weight Ounce Fraction Value 
    ''' </summary>
    Public Property Parent1WeightFractionStdValue As DictionaryEntry

        Get

            ' The weight's own ounce fraction is shown only for a standard-mode weight above
            ' zero grams. In every other case the default list entry is returned. The setter
            ' below rebuilds the weight with a new fraction only in standard mode, and only
            ' when pounds or ounces already hold a value. A zero key with both boxes empty
            ' clears the weight; CDec of a Nothing key is also 0, so an empty entry clears it
            ' too.
            If Not Parent1Weight Is Nothing AndAlso Parent1Weight.TotalWeightInGrams > 0 AndAlso IsMeasurementStandard Then

                Return Parent1Weight.OunceFractions

            Else

                ' CInt rounds the key before the test, halves to even, so a key of 0.4 or 0.5
                ' matches as well as an exact 0; the first match wins. If no key rounds to 0,
                ' FirstOrDefault returns an empty DictionaryEntry whose Key is Nothing.
                Return Weight.AvailableFractionWeightStdValues.Where(Function(_Item As DictionaryEntry) CDec(CInt(_Item.Key)) = 0).FirstOrDefault()

            End If

        End Get

        Set(value As DictionaryEntry)

            '' Check whether the data is valid or not
            If Not value.Key Is Nothing AndAlso (Parent1WeightLargeValue.HasValue Or Parent1WeightSmallValue.HasValue) Then

                '' Based on measurement standard, update the weight object
                If IsMeasurementStandard Then

                    '' Set the standard weight property with the fraction value input
                    Parent1Weight = New Weight(MeasurementType.Standard, If(Parent1WeightLargeValue Is Nothing, 0, Parent1WeightLargeValue), If(Parent1WeightSmallValue Is Nothing, 0, Parent1WeightSmallValue), value.Key)

                End If

            End If

            '' Set the data based on null value for fraction
            If CDec(value.Key) = 0 AndAlso Parent1WeightLargeValue Is Nothing AndAlso Parent1WeightSmallValue Is Nothing Then Parent1Weight = Nothing

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            MyBase.RaisePropertyChanged("Parent1BMI")

        End Set

    End Property

#End Region

#Region " BMI "

    ''' <summary>
    ''' Parent 1 BMI
    ''' </summary>
    Public ReadOnly Property Parent1BMI As Nullable(Of Decimal)

        Get
            Dim _bmi As Decimal = 0.0
            '' Based on null values of height and weight return null
            If Not IsNothing(Parent1Height) And Not IsNothing(Parent1Weight) Then

                '' Calculate parent bmi using Anthropometric class
                _bmi = AnthropometricContact.GetBMI(Parent1Height, Parent1Weight, IsMeasurementStandard)

                ' A BMI of zero or less is returned as Nothing so the field stays blank, the
                ' same as when height or weight is missing. Both IsNothing tests are plain
                ' calls, so the non-short-circuit And above never dereferences a missing
                ' object.
                If _bmi > 0 Then Return _bmi Else Return Nothing

            Else

                Return Nothing

            End If

        End Get

    End Property

#End Region

#End Region

#Region " Measurements "

#Region " Height "

    ''' <summary>
    ''' Parent 2 Height
    ''' </summary>
    Public Property Parent2Height As Length

        Get

            Return m_TempParent2Height

        End Get

        Set(value As Length)

            ' Stored before ValidateHeight, which reads Parent2Height back; the null branch
            ' skips the check and raises the change itself.
            m_TempParent2Height = value

            If Not value Is Nothing Then

                ValidateHeight("Parent2HeightSmallValue")

            Else

                ClearValidationErrors("Parent2HeightSmallValue")

                RaisePropertyChanged("Parent2HeightSmallValue")

            End If

        End Set

    End Property

    ''' <summary>
    ''' Parent 2 Height small value property
    ''' </summary>
    Public Property Parent2HeightSmallValue As Nullable(Of Decimal)

        Get

            '' Check for null
            If Not IsNothing(Parent2Height) Then

                ' The unit flag is read at get time, so one Length shows as inches or
                ' centimetres depending on the current mode.
                If IsMeasurementStandard Then

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent2Height.TotalInches = 0 Then

                        Return Nothing

                    Else

                        Return Parent2Height.TotalInches

                    End If

                Else

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent2Height.Length = 0 Then

                        Return Nothing

                    Else

                        Return Parent2Height.TotalCentimeters

                    End If

                End If

            Else

                Return Nothing

            End If

        End Get

        Set(value As Nullable(Of Decimal))

            ' Same rules as Parent1HeightSmallValue: standard input is combined with the
            ' selected fraction's key, metric input is rounded to one decimal, and an empty box
            ' clears the height.
            If value.HasValue Then

                '' Based on measurement standard update the length object
                If IsMeasurementStandard Then

                    '' Set the standard length property with the inch value input
                    Parent2Height = New Length(MeasurementType.Standard, 0, value, CDec(If(Parent2HeightFractionStdValue Is Nothing, 0, Parent2HeightFractionStdValue.Value)))

                Else

                    '' Set the metric length property with the centimeters value input
                    Parent2Height = New Length(MeasurementType.Metric, Math.Round(CDec(value), 1))

                End If

            Else

                ' An emptied box clears the height and its messages; the page is still marked
                ' dirty below.
                Parent2Height = Nothing

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent2BMI")

        End Set

    End Property

    ''' <summary>
    ''' Parent 2 height fraction value 
    ''' </summary>
    Public Property Parent2HeightFractionStdValue As CustomValueCollectionItem

        Get

            '' Fetch the parent2height model object smallvalue to get the fraction value 
            '' Only get the fraction,do not set it. By setting the parent2height fraction,you're editing the data
            If m_Parent2HeightFractionStdValue Is Nothing Then

                ' Same lazy rule as parent 1: the cache is filled from the height only while
                ' it is empty, and only in standard mode.
                If Not Parent2Height Is Nothing Then

                    '' default fraction values have been filtered out already
                    If IsMeasurementStandard Then

                        m_Parent2HeightFractionStdValue = AvailableHeightFractionStdValues.Where(Function(item) item.Value.Equals(Parent2Height.InchFractions.Key)).FirstOrDefault()

                    End If

                Else

                    m_Parent2HeightFractionStdValue = Nothing

                End If

            End If

            Return m_Parent2HeightFractionStdValue

        End Get

        Set(value As CustomValueCollectionItem)

            '' Check whether the data is valid or not
            If Not value Is Nothing Then

                ' As for parent 1, a fraction only changes a height that already has whole
                ' inches, and only in standard mode.
                If Parent2HeightSmallValue.HasValue Then

                    '' Based on measurement standard, update the length object
                    If IsMeasurementStandard Then

                        '' Set the standard length property with the fraction value input
                        '' Although the SmallValue is null must set to zero to create a valid length
                        Parent2Height = New Length(MeasurementType.Standard, 0, If(Parent2HeightSmallValue IsNot Nothing, Parent2HeightSmallValue, 0), CDec(value.Value))

                    End If

                End If

                '' Set the data based on null value for fraction
                If CDec(value.Value) = 0 AndAlso Not Parent2HeightSmallValue.HasValue Then Parent2Height = Nothing

            Else

                ' Clearing the fraction keeps the inches as a MeasurementType.Standard height
                ' without a fraction argument; with no inches the height is cleared.
                If Parent2HeightSmallValue.HasValue Then

                    '' make sure to set the existing fractions to default
                    '' this condition set only for nullable value which pass nothing gets treated as default null
                    Parent2Height = New Length(MeasurementType.Standard, 0, If(Parent2HeightSmallValue IsNot Nothing, Parent2HeightSmallValue, 0))

                Else

                    Parent2Height = Nothing

                End If

            End If

            '' Update the fraction value based on the changed data
            If Not Parent2Height Is Nothing Then

                '' default fraction values have been filtered out already
                If IsMeasurementStandard Then

                    ' Refreshes the cache from the Length just built, so the getter reflects
                    ' what the model stored.
                    m_Parent2HeightFractionStdValue = AvailableHeightFractionStdValues.Where(Function(item) item.Value.Equals(Parent2Height.InchFractions.Key)).FirstOrDefault()

                End If

            Else

                m_Parent2HeightFractionStdValue = Nothing

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent2BMI")

        End Set

    End Property

#End Region

#Region " Weight "

    ''' <summary>
    ''' Parent 2 weight initialization
    ''' </summary>
    Public Property Parent2Weight As Weight

        Get

            Return m_TempParent2Weight

        End Get

        Set(value As Weight)

            ' Stored before ValidateWeight, which reads Parent2Weight back; the null branch
            ' skips the check and raises the change itself.
            m_TempParent2Weight = value

            If Not value Is Nothing Then

                ValidateWeight("Parent2WeightLargeValue")

            Else

                ClearValidationErrors("Parent2WeightLargeValue")

                RaisePropertyChanged("Parent2WeightLargeValue")

            End If

        End Set

    End Property

    ''' <summary>
    ''' Parent 2 Weight ounce property
    ''' </summary>
    Public Property Parent2WeightSmallValue As Nullable(Of Integer)

        Get

            '' Check for null value
            If Not IsNothing(Parent2Weight) Then

                If IsMeasurementStandard Then

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent2Weight.Ounces = 0 Then

                        Return Nothing

                    Else

                        Return Parent2Weight.Ounces

                    End If

                Else

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent2Weight.Grams = 0 Then

                        Return Nothing

                    Else

                        Return Parent2Weight.Grams

                    End If

                End If

            Else

                Return Nothing

            End If

        End Get

        Set(value As Nullable(Of Integer))

            ' Same combination rules as for parent 1: the current large value and fraction are
            ' read before the weight is replaced, and an empty large box counts as 0.
            If value.HasValue Then

                '' Based on measurement standard update the weight object
                If IsMeasurementStandard Then

                    '' Set the standard weight property with the ounce value input
                    Parent2Weight = New Weight(MeasurementType.Standard, If(Parent2WeightLargeValue Is Nothing, 0, Parent2WeightLargeValue), CDec(value), Parent2WeightFractionStdValue.Key)

                Else

                    '' Set the metric weight property with the gram value input
                    Parent2Weight = New Weight(MeasurementType.Metric, If(Parent2WeightLargeValue Is Nothing, 0, Parent2WeightLargeValue), CInt(value))

                End If

            Else

                ' Clearing the small box keeps a weight only while the large part is above
                ' zero; otherwise the weight becomes Nothing.
                If Parent2WeightLargeValue.HasValue AndAlso Parent2WeightLargeValue.Value > 0 Then

                    '' Based on measurement standard update the weight object
                    If IsMeasurementStandard Then

                        '' Set the standard weight property with the set small value null input
                        Parent2Weight = New Weight(MeasurementType.Standard, Parent2WeightLargeValue.Value, 0, Parent2WeightFractionStdValue.Key)

                    Else

                        '' Set the metric weight property with the set small value null input
                        Parent2Weight = New Weight(MeasurementType.Metric, Parent2WeightLargeValue.Value, 0)

                    End If

                Else

                    Parent2Weight = Nothing

                End If

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent2BMI")

        End Set

    End Property

    ''' <summary>
    ''' Parent 2 Weight pound property
    ''' </summary>
    Public Property Parent2WeightLargeValue As Nullable(Of Integer)

        Get

            '' Check for null value
            If Not IsNothing(Parent2Weight) Then

                If IsMeasurementStandard Then

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent2Weight.Pounds = 0 Then

                        Return Nothing

                    Else

                        Return Parent2Weight.Pounds

                    End If

                Else

                    '' Check for zero value to return null to avoid blank field appears zero in UI
                    If Parent2Weight.Kilograms = 0 Then

                        Return Nothing

                    Else

                        Return Parent2Weight.Kilograms

                    End If

                End If

            Else

                Return Nothing

            End If

        End Get

        Set(value As Nullable(Of Integer))

            '' Check for null value to make sure it has a value
            If value.HasValue Then

                ' The current ounces (or grams) and fraction are read from Parent2Weight
                ' before it is replaced, so they survive a new pound or kilogram entry.
                If IsMeasurementStandard Then

                    '' Set the standard weight property with pound lagevalue
                    Parent2Weight = New Weight(MeasurementType.Standard, value, If(Parent2WeightSmallValue Is Nothing, 0, Parent2WeightSmallValue), Parent2WeightFractionStdValue.Key)

                Else

                    '' Set the metric weight property with Kilogram value
                    Parent2Weight = New Weight(MeasurementType.Metric, value, If(Parent2WeightSmallValue Is Nothing, 0, Parent2WeightSmallValue))

                End If

            Else

                ' Clearing the large box keeps a weight only while the small part is above
                ' zero; otherwise the weight becomes Nothing.
                If Parent2WeightSmallValue.HasValue AndAlso Parent2WeightSmallValue.Value > 0 Then

                    '' Base3d on the Measurement standard change the unit to standard Vs metric
                    If IsMeasurementStandard Then

                        '' Set the standard weight property with the set small value null input
                        Parent2Weight = New Weight(MeasurementType.Standard, 0, Parent2WeightSmallValue.Value, Parent2WeightFractionStdValue.Key)

                    Else

                        '' Set the metric weight property with the set small value null input
                        Parent2Weight = New Weight(MeasurementType.Metric, 0, Parent2WeightSmallValue.Value)

                    End If

                Else

                    Parent2Weight = Nothing

                End If

            End If

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent2BMI")

        End Set

    End Property

    ''' <summary>
    ''' Parent 2 Weight Ounce Fraction Value 
    ''' </summary>
    Public Property Parent2WeightFractionStdValue As DictionaryEntry

        Get

            ' Same rules as Parent1WeightFractionStdValue: the weight's own fraction only for
            ' a positive standard weight, else the entry whose key rounds to 0.
            If Not Parent2Weight Is Nothing AndAlso Parent2Weight.TotalWeightInGrams > 0 AndAlso IsMeasurementStandard Then

                Return Parent2Weight.OunceFractions

            Else

                Return Weight.AvailableFractionWeightStdValues.Where(Function(_Item As DictionaryEntry) CDec(CInt(_Item.Key)) = 0).FirstOrDefault()

            End If

        End Get

        Set(value As DictionaryEntry)

            '' Check whether the data is null or not
            If Not value.Key Is Nothing AndAlso (Parent2WeightLargeValue.HasValue Or Parent2WeightSmallValue.HasValue) Then

                '' Based on measurement standard, update the weight object
                If IsMeasurementStandard Then

                    '' Set the standard weight property with the fraction value input
                    Parent2Weight = New Weight(MeasurementType.Standard, If(Parent2WeightLargeValue Is Nothing, 0, Parent2WeightLargeValue), If(Parent2WeightSmallValue Is Nothing, 0, Parent2WeightSmallValue), value.Key)

                End If

            End If

            '' Set the data based on null value for fraction
            If CDec(value.Key) = 0 AndAlso Parent2WeightLargeValue Is Nothing AndAlso Parent2WeightSmallValue Is Nothing Then Parent2Weight = Nothing

            '' Update the changes to the database when user enters any value or change the value to set page is dirty
            PageIsDirty = True

            '' BMI property raised change notification
            RaisePropertyChanged("Parent2BMI")

        End Set

    End Property

#End Region

#Region " BMI "

    ''' <summary>
    ''' Parent 2 BMI
    ''' </summary>
    Public ReadOnly Property Parent2BMI As Nullable(Of Decimal)

        Get

            Dim _bmi As Decimal = 0.0

            '' based on the height and weight value change the BMI is calculated
            If Not IsNothing(Parent2Height) And Not IsNothing(Parent2Weight) Then

                '' Calculate parent bmi using Anthropometric class
                _bmi = AnthropometricContact.GetBMI(Parent2Height, Parent2Weight, IsMeasurementStandard)

                ' As for parent 1, a BMI of zero or less is returned as Nothing so the field
                ' stays blank.
                If _bmi > 0 Then Return _bmi Else Return Nothing

            Else

                Return Nothing

            End If

        End Get

    End Property

#End Region

#End Region

#Region " Command Methods "

    ''' <summary>
    ''' Cancel button command
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand

        Get

            ' Each read builds a new RelayCommand. No can-execute predicate is passed, unlike
            ' OkayButtonCommand.
            Return New RelayCommand(New Action(Of Object)(AddressOf CancelButtonCommand))

        End Get

    End Property

    ''' <summary>
    ''' Required to let the application know whether the command can be executed now or not
    ''' </summary>
    Public ReadOnly Property OkayButtonCommand As ICommand

        Get

            ' The predicate disables Okay while PageIsReadOnly is True. It runs whenever the
            ' command's CanExecute is queried, not only when this property is read.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnOkay), _
                                    Function(param) Not PageIsReadOnly)

        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Handle the cancel button events
    ''' </summary>
    Private Sub CancelButtonCommand(param As Object)

        ' Raised with Nothing; the command parameter is not passed on to subscribers.
        RaiseEvent OnCancelButtonCommand(Nothing)

    End Sub

    ''' <summary>
    ''' Handle the okay button events
    ''' </summary>
    ''' <param name="param">object values</param>
    Private Sub OnOkay(param As Object)

        ' Raised with Nothing; the command parameter is not passed on to subscribers.
        RaiseEvent OnOkayButtonCommand(Nothing)

    End Sub

    ''' <summary>
    ''' Validation for Parental Data
    ''' </summary>
    Public Sub CheckParentalBMIForValidationErrors()

        ''Clear Parent 1 height and weight Validation error
        ClearValidationErrors("Parent1HeightSmallValue")
        ' All four fields are cleared before any check. Messages from earlier values or the
        ' other unit system therefore never remain, and repeated calls do not stack duplicate
        ' messages.
        ClearValidationErrors("Parent2HeightSmallValue")

        ClearValidationErrors("Parent1WeightLargeValue")
        ClearValidationErrors("Parent2WeightLargeValue")

        ' Parent 1
        If Not Parent1Height Is Nothing Then

            ' A zero-length height is treated like no height here: it is neither range-checked
            ' nor used to require a weight.
            If Parent1Height.Length > 0 Then

                Dim _result As WICElementValidationResultHeightHelper

                ' Standard heights are checked in inches against one element and metric
                ' heights in centimetres against another. The message quotes the minimum and
                ' maximum of the unit system in use.
                If IsMeasurementStandard Then

                    '' For Height - Standard
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHT, Parent1Height.TotalLengthInInches))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Below-range, above-range and implausible results become Warnings.
                        ' The Illegal and Impossible results become Errata. Any other non-OK
                        ' result adds no message.
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    '' For Height - Metric
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHTCM, Parent1Height.TotalCentimeters))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

                ' The missing-weight message goes on the weight field, not the height field,
                ' and is an Erratum. OrElse is needed here: with And, a Nothing weight would
                ' be dereferenced.
                If Parent1Weight Is Nothing OrElse Parent1Weight.TotalWeightInGrams = 0 Then AddValidationError("Parent1WeightLargeValue", "Parent 1 Weight is Required if Parent 1 Height is entered.", MessageType.Erratum)

            End If


        End If

        If Not Parent1Weight Is Nothing Then

            ' Zero grams counts as no weight, so a weight object that holds nothing is neither
            ' range-checked nor used to require a height.
            If Parent1Weight.TotalWeightInGrams > 0 Then

                If IsMeasurementStandard Then

                    Dim _result As WICElementValidationResultWeightHelper

                    '' For Weight -Standard
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTOZ, Parent1Weight.TotalWeightInOunces))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    Dim _result As WICElementValidationResultWeightHelper

                    '' For Weight -Metric
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTKG, Parent1Weight.TotalWeightInKiloGrams))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

                ' The missing-height message shares the Parent1HeightSmallValue key, so it can
                ' appear beside a height range message from the block above.
                If Parent1Height Is Nothing OrElse Parent1Height.Length = 0 Then AddValidationError("Parent1HeightSmallValue", "Parent 1 Height is Required if Parent 1 Weight is entered.", MessageType.Erratum)

            End If


        End If

        ' Parent 2
        If Not Parent2Height Is Nothing Then

            ' Parent 2 follows the same rules as parent 1, with its messages stored under the
            ' Parent2 property names.
            If Parent2Height.Length > 0 Then

                Dim _result As WICElementValidationResultHeightHelper

                If IsMeasurementStandard Then

                    '' For Height - Standard
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHT, Parent2Height.TotalLengthInInches))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    '' For Height - Metric
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHTCM, Parent2Height.TotalCentimeters))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

                ' As for parent 1, a height without a positive weight raises an Erratum on the
                ' weight field.
                If Parent2Weight Is Nothing OrElse Parent2Weight.TotalWeightInGrams = 0 Then AddValidationError("Parent2WeightLargeValue", "Parent 2 Weight is Required if Parent 2 Height is entered.", MessageType.Erratum)

            End If

        End If

        If Not Parent2Weight Is Nothing Then

            If Parent2Weight.TotalWeightInGrams > 0 Then

                If IsMeasurementStandard Then

                    Dim _result As WICElementValidationResultWeightHelper

                    '' For Weight -Standard
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTOZ, Parent2Weight.TotalWeightInOunces))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    Dim _result As WICElementValidationResultWeightHelper

                    '' For Weight -Metric
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTKG, Parent2Weight.TotalWeightInKiloGrams))

                    If _result.Result <> WICElementValidationResult.OK Then

                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

                ' As for parent 1, a weight without a positive height raises an Erratum on the
                ' height field.
                If Parent2Height Is Nothing OrElse Parent2Height.Length = 0 Then AddValidationError("Parent2HeightSmallValue", "Parent 2 Height is Required if Parent 2 Weight is entered.", MessageType.Erratum)

            End If

        End If

        '' Raise property changed to reflect on the UI
        RaisePropertyChanged("Parent1HeightSmallValue", "Parent1WeightLargeValue", "Parent2HeightSmallValue", "Parent2WeightLargeValue")

    End Sub

    ''' <summary>
    ''' Validate Height
    ''' </summary>
    ''' <param name="PropertyName"></param>
    Private Sub ValidateHeight(PropertyName As String)

        '' Clear out validation for the PropertyName
        ClearValidationErrors(PropertyName)

        ' Only the two height property names are handled. Any other name just has its messages
        ' cleared and its change raised.
        Select Case PropertyName

            Case "Parent1HeightSmallValue"

                '' Source of messages necessary in the event of a WIC Rule violation
                Dim _result As WICElementValidationResultHeightHelper

                ' Precondition: Parent1Height is not Nothing, which holds because the setter
                ' only calls this for a non-null value. Unlike
                ' CheckParentalBMIForValidationErrors, a zero-length height is range-checked
                ' here and no missing-weight check is made.
                If IsMeasurementStandard Then

                    '' Standard
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHT, Parent1Height.TotalLengthInInches))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    '' Metric
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHTCM, Parent1Height.TotalCentimeters))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1HeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

            Case "Parent2HeightSmallValue"

                Dim _result As WICElementValidationResultHeightHelper

                '' Source of messages necessary in the event of a WIC Rule violation
                If IsMeasurementStandard Then

                    '' Standard
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHT, Parent2Height.TotalLengthInInches))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    '' Metric
                    _result = New WICElementValidationResultHeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1HEIGHTCM, Parent2Height.TotalCentimeters))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2HeightSmallValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2HeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If


        End Select

        '' Raise the property update to reflect on the UI
        RaisePropertyChanged(PropertyName)

    End Sub

    ''' <summary>
    ''' Validate weight
    ''' </summary>
    ''' <param name="PropertyName">Property Name</param>
    Private Sub ValidateWeight(PropertyName As String)

        '' Clear out validation for the PropertyName
        ClearValidationErrors(PropertyName)

        ' Only the two weight property names are handled. Any other name just has its messages
        ' cleared and its change raised.
        Select Case PropertyName

            Case "Parent1WeightLargeValue"

                '' Source of messages necessary in the event of a WIC Rule violation
                Dim _result As WICElementValidationResultWeightHelper

                ' Precondition: Parent1Weight is not Nothing, as the setter guarantees. Unlike
                ' CheckParentalBMIForValidationErrors, a zero weight is still range-checked
                ' here and no missing-height check is made.
                If IsMeasurementStandard Then

                    '' Standard
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTOZ, Parent1Weight.TotalWeightInOunces))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    '' Metric
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTKG, Parent1Weight.TotalWeightInKiloGrams))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent1WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent1WeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

            Case "Parent2WeightLargeValue"


                '' Source of messages necessary in the event of a WIC Rule violation
                Dim _result As WICElementValidationResultWeightHelper

                ' Precondition: Parent2Weight is not Nothing, as its setter guarantees.
                If IsMeasurementStandard Then

                    '' Standard
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTOZ, Parent2Weight.TotalWeightInOunces))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Implausible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Impossible, _result.StandardMinValue.DisplayString(IsMeasurementStandard), _result.StandardMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                Else

                    '' Metric
                    _result = New WICElementValidationResultWeightHelper(WICElementRangeValidation.Validate(WICElement.PARENT1WEIGHTKG, Parent2Weight.TotalWeightInKiloGrams))

                    If _result.Result <> WICElementValidationResult.OK Then

                        ' Since, we don't want to impede the user from saving a Warning, we will use MessageType.Warning
                        If _result.Result = WICElementValidationResult.BelowRange Or _result.Result = WICElementValidationResult.AboveRange Or _result.Result = WICElementValidationResult.Implausible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Implausible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Warning)

                            ' In this instance, we will use MessageType.Erratum to stop the user from saving
                        ElseIf _result.Result = WICElementValidationResult.IllegalBelowRange Or _result.Result = WICElementValidationResult.IllegalAboveRange Or _result.Result = WICElementValidationResult.Impossible Then

                            AddValidationError("Parent2WeightLargeValue", String.Format(StringTable.AnthropometricContact.ValidationErrorMessages.Parent2WeightOutOfrange_Impossible, _result.MetricMinValue.DisplayString(IsMeasurementStandard), _result.MetricMaxValue.DisplayString(IsMeasurementStandard)), MessageType.Erratum)

                        End If

                    End If

                End If

        End Select

        '' Raise the property update to reflect on the UI
        RaisePropertyChanged(PropertyName)

    End Sub

    ''' <summary>
    ''' Handles the Measurement standard change 
    ''' </summary>
    ''' <param name="parameter">Boolean value true for standard and false for metric</param>
    Private Sub OnMeasurementStandardChangeEvent(ByVal parameter As Object)

        '' Raise the Measurement standard event
        RaisePropertyChanged("IsMeasurementStandard")

        '' Validate the Parental changes
        CheckParentalBMIForValidationErrors()

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Cancel button click
    ''' </summary>
    Public Event OnCancelButtonCommand(ByVal param As Object)

    ''' <summary>
    ''' Event to close the popup and save BMI data.
    ''' </summary>
    Public Event OnOkayButtonCommand(ByVal param As Object)

#End Region

#Region " Unload "

    ''' <summary>
    ''' Unload
    ''' </summary>
    Public Overrides Sub Unload()

        '' Unregister event
        EventAggregatorservice.EventService.GetEvent(Of IsMeasurementStandardChangeEvent)().Unsubscribe(AddressOf OnMeasurementStandardChangeEvent)

        '' Base unload
        MyBase.Unload()

    End Sub

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' The base constructor runs first. After it, error listening is switched on and the
        ' unit-change event is subscribed on the UI thread, so a switch between standard and
        ' metric revalidates every field against the new unit's limits. Unload removes that
        ' subscription.
        MyBase.New()

        '' Set up validation error listening
        ListenforErrorChanges = True

        '' Event registration
        EventAggregatorservice.EventService.GetEvent(Of IsMeasurementStandardChangeEvent)().Subscribe(AddressOf OnMeasurementStandardChangeEvent, ThreadOption.UIThread)

    End Sub

#End Region

End Class
