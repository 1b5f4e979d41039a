''' <summary>
''' Holds the choices for issuing manual food instruments along one of two paths: a standard food
''' package with a package count, or a manual template with a template count. Each selection or
''' count setter stores the value, validates it, raises a change notification and marks the page
''' dirty. Validation applies only to the path whose selected flag is set, so those flags must be
''' assigned before the values for the rules to take effect. CheckPreSaveValidation pushes any field
''' not yet validated back through its setter, so untouched fields are still checked before save.
''' </summary>
Public Class ManualFoodInstrument
    Inherits ViewModelBase

#Region "Constructor"

#End Region

#Region "Public Properties"

    Private m_StandardPackages As List(Of Tormevo.Model.ManualTemplate)
    ''' <summary>
    ''' Gets or sets the list of manual templates
    ''' </summary>
    Public Property StandardFoodPackages() As List(Of Model.ManualTemplate)
        Get
            Return m_StandardPackages
        End Get
        Set(ByVal value As List(Of Model.ManualTemplate))
            m_StandardPackages = value
        End Set
    End Property

    Private m_ManualTemplates As List(Of Tormevo.Model.ManualTemplate)
    ''' <summary>
    ''' Gets or sets the list of manual templates
    ''' </summary>
    Public Property ManualTemplates() As List(Of Model.ManualTemplate)
        Get
            Return m_ManualTemplates
        End Get
        Set(ByVal value As List(Of Model.ManualTemplate))
            m_ManualTemplates = value
        End Set
    End Property

    Private m_SelectedPackage As String

    Private m_PackageCount As Integer

    Private m_SelectedManualFoodTemplate As Model.ManualTemplate
    Public Property SelectedManualFoodTemplate() As Model.ManualTemplate
        Get
            Return m_SelectedManualFoodTemplate
        End Get
        Set(ByVal value As Model.ManualTemplate)
            m_SelectedManualFoodTemplate = value
            Validate("SelectedManualFoodTemplate")
            RaisePropertyChanged("SelectedManualFoodTemplate")
            PageIsDirty = True
        End Set
    End Property


    Private m_StandardFoodPackageCount As Integer
    Public Property StandardFoodPackageCount() As Integer
        Get
            Return m_StandardFoodPackageCount
        End Get
        Set(ByVal value As Integer)
            m_StandardFoodPackageCount = value
            Validate("StandardFoodPackageCount")
            RaisePropertyChanged("StandardFoodPackageCount")
            PageIsDirty = True
        End Set
    End Property


    Private m_ManualTemplatesCount As Integer
    Public Property ManualTemplateCount() As Integer
        Get
            Return m_ManualTemplatesCount
        End Get
        Set(ByVal value As Integer)
            m_ManualTemplatesCount = value
            Validate("ManualTemplateCount")
            RaisePropertyChanged("ManualTemplateCount")
            PageIsDirty = True
        End Set
    End Property


    Private m_SelectedStandardFoodPackage As Model.ManualTemplate
    Public Property SelectedStandardFoodPackage() As Model.ManualTemplate
        Get
            Return m_SelectedStandardFoodPackage
        End Get
        Set(ByVal value As Model.ManualTemplate)
            m_SelectedStandardFoodPackage = value
            Validate("SelectedStandardFoodPackage")
            RaisePropertyChanged("SelectedStandardFoodPackage")
            PageIsDirty = True
        End Set
    End Property


    Private m_IsStandardPackageSelected As Boolean
    ''' <summary>
    ''' Turning the standard path off clears its two errors so stale ones are dropped. Turning it on
    ''' does not revalidate; that happens on the next set or in CheckPreSaveValidation.
    ''' </summary>
    Public Property IsStandardPackageSelected() As Boolean
        Get
            Return m_IsStandardPackageSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsStandardPackageSelected = value
            If Not value Then
                ClearValidationErrors("StandardFoodPackageCount")
                ClearValidationErrors("SelectedStandardFoodPackage")
            End If
        End Set
    End Property


    Private m_IsManualTemplateSelected As Boolean
    ''' <summary>
    ''' Unlike IsStandardPackageSelected, clearing this flag leaves any existing manual template
    ''' errors in place.
    ''' </summary>
    Public Property IsManualTemplateSelected() As Boolean
        Get
            Return m_IsManualTemplateSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsManualTemplateSelected = value
        End Set
    End Property

#End Region

#Region "Overrides"
    ''' <summary>
    ''' Reassigning a field to its own value routes it through the setter, which runs Validate and
    ''' sets PageIsDirty. For example, an untouched StandardFoodPackageCount of 0 with the standard
    ''' path selected gains the zero-count error here.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()


        If Not HasBeenValidated("StandardFoodPackageCount") Then StandardFoodPackageCount = m_StandardFoodPackageCount
        If Not HasBeenValidated("ManualTemplateCount") Then ManualTemplateCount = m_ManualTemplatesCount
        If Not HasBeenValidated("SelectedStandardFoodPackage") Then SelectedStandardFoodPackage = m_SelectedStandardFoodPackage
        If Not HasBeenValidated("SelectedManualFoodTemplate") Then SelectedManualFoodTemplate = m_SelectedManualFoodTemplate
    End Sub

#End Region

#Region "IDataErrorInfo"

    ''' <summary>
    ''' Each case first clears its property's earlier errors and then adds at most one. A case does
    ''' nothing at all when its path flag is off, leaving earlier errors untouched.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        Select Case propertyName
            Case "StandardFoodPackageCount"
                If (Me.IsStandardPackageSelected) Then
                    ClearValidationErrors("StandardFoodPackageCount")
                    ' The Not > 0 test rejects zero and negative counts: 0 or -2 give
                    ' StandardFoodPackageCountZero, while 3 passes.
                    If Not StandardFoodPackageCount > 0 Then
                        AddValidationError("StandardFoodPackageCount", StringTable.Food.FoodInstrument.ValidationErrorMessages.StandardFoodPackageCountZero, MessageType.Erratum)
                    End If
                End If
            Case "ManualTemplateCount"
                If (Me.IsManualTemplateSelected) Then
                    ClearValidationErrors("ManualTemplateCount")
                    If Not ManualTemplateCount > 0 Then AddValidationError("ManualTemplateCount", StringTable.Food.FoodInstrument.ValidationErrorMessages.ManualTemplateCountZero, MessageType.Erratum)
                End If
            Case "SelectedManualFoodTemplate"
                If (Me.IsManualTemplateSelected) Then
                    ClearValidationErrors("SelectedManualFoodTemplate")

                    ' A template object whose Name is Nothing counts as no selection and gets the
                    ' same message.
                    If SelectedManualFoodTemplate Is Nothing Then
                        AddValidationError("SelectedManualFoodTemplate", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectManualTemplateType, MessageType.Erratum)
                    ElseIf SelectedManualFoodTemplate.Name Is Nothing Then
                        AddValidationError("SelectedManualFoodTemplate", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectManualTemplateType, MessageType.Erratum)
                    End If
                End If

            Case "SelectedStandardFoodPackage"
                If (Me.IsStandardPackageSelected) Then
                    ClearValidationErrors("SelectedStandardFoodPackage")

                    ' Same rule as the manual template case: a missing package or one with a
                    ' Nothing Name both raise SelectStandardFoodPackageType.
                    If SelectedStandardFoodPackage Is Nothing Then
                        AddValidationError("SelectedStandardFoodPackage", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectStandardFoodPackageType, MessageType.Erratum)
                    ElseIf SelectedStandardFoodPackage.Name Is Nothing Then
                        AddValidationError("SelectedStandardFoodPackage", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectStandardFoodPackageType, MessageType.Erratum)
                    End If
                End If
        End Select
    End Sub


#End Region

End Class
