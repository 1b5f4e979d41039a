' Holds the state of a popup for food instrument risk-analysis settings and fills it when
' constructed. FITypes is the full list of types and VisibleFITypes is the subset currently shown.
' The Categorize part of the class filters VisibleFITypes and saves the choices.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Partial Public Class VendorRiskAnalysisFISettings
    Inherits ViewModelBase

#Region " Members "


#End Region

    Public Property FITypes As List(Of Tormevo.Model.VendorRiskAnalysisFIType)
        Get
            Return m_FITypes
        End Get
        Set(value As List(Of Tormevo.Model.VendorRiskAnalysisFIType))
            m_FITypes = value
            RaisePropertyChanged("FITypes")
        End Set
    End Property

    Private m_FITypes As List(Of Tormevo.Model.VendorRiskAnalysisFIType)

    Public Property VisibleFITypes As ObservableCollection(Of Tormevo.Model.VendorRiskAnalysisFIType)
        Get
            Return m_VisibleFITypes
        End Get
        Set(value As ObservableCollection(Of Tormevo.Model.VendorRiskAnalysisFIType))
            m_VisibleFITypes = value
            RaisePropertyChanged("VisibleFITypes")
        End Set
    End Property

    ''' <summary>
    ''' Created here so that VisibleFITypes already exists when the constructor's call to
    ''' CreateFIList clears it and adds to it.
    ''' </summary>
    Private m_VisibleFITypes As New ObservableCollection(Of Tormevo.Model.VendorRiskAnalysisFIType)

    Public Property SelectedType As Tormevo.Model.VendorRiskAnalysisFIType
        Get
            Return m_SelectedType
        End Get
        Set(value As Tormevo.Model.VendorRiskAnalysisFIType)
            m_SelectedType = value
            RaisePropertyChanged("SelectedType")
        End Set
    End Property

    Private m_SelectedType As Tormevo.Model.VendorRiskAnalysisFIType


    ''' <summary>
    ''' Raised only after OnSaveSettings has saved a new setting and closed the popup.
    ''' </summary>
    Public Event SaveButtonPressed()

    Public Sub New(ByVal _FISettingsModel As VendorRiskAnalysisFISetting)
        m_Settings = _FISettingsModel
        ' FITypes must be set before CreateFIList runs, because CreateFIList loops over the list
        ' it is given. Passing Nothing to CreateFIList applies no filter, so every type starts
        ' visible.
        FITypes = VendorRiskAnalysisFISetting.GetFITypesForRiskAnaylsis(m_Settings)
        CreateFIList(FITypes, Nothing)
        Categories = FoodCategory.GetAllFoodCategories()
    End Sub

''' <summary>
''' Kept only to load the types in the constructor; the save path builds a new setting instead of
''' changing this one.
''' </summary>
Private m_Settings As VendorRiskAnalysisFISetting

End Class
