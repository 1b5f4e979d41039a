' Wraps Model.Lookup.GrowthChartType as a LookupBase item and keeps its own copy of the chart's
' codes, target, axis titles, measurement text and numeric axis bounds and intervals. The
' constructor snapshots those values from the model. After that, the properties read and write
' only the private fields, so edits here never reach the model and later model edits never appear
' here. ID, Name, DisplayOrder and IsActive still read the stored model live through LookupBase.
' The implicit conversion back to a model carries only the ID.
Imports Tormevo.Model
Namespace Lookup

    Public Class GrowthChartType
        Inherits LookupBase

        ''' <summary>
        ''' Chart and target codes and text, taken from the model at construction.
        ''' </summary>
        Private m_ChartTypeCode As String
        Private m_TargetCode As String
        Private m_Target As String
        ''' <summary>
        ''' Y-axis settings: the title and measurement text, plus the numeric minimum, maximum and
        ''' interval, all copied from the model in the constructor.
        ''' </summary>
        Private m_YTitle As String
        Private m_YMeasurement As String
        Private m_YMin As Double
        Private m_YMax As Double
        Private m_YInterval As Double
        ''' <summary>
        ''' X-axis settings that mirror the Y-axis fields above.
        ''' </summary>
        Private m_XTitle As String
        Private m_XMeasurement As String
        Private m_XMin As Double
        Private m_XMax As Double
        Private m_XInterval As Double

        ''' <summary>
        ''' The cast succeeds because in this class only the constructor assigns m_LookupBase, and
        ''' it always passes a GrowthChartType.
        ''' </summary>
        Public ReadOnly Property GrowthChartTypeModel() As Model.Lookup.GrowthChartType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.GrowthChartType)
            End Get
        End Property

        ''' <summary>
        ''' Plain field-backed property; the setter changes only this wrapper and raises no change
        ''' notification.
        ''' </summary>
        Public Property ChartTypeCode() As String
            Get
                Return m_ChartTypeCode
            End Get
            Set(ByVal value As String)
                m_ChartTypeCode = value
            End Set
        End Property

        Public Property TargetCode() As String
            Get
                Return m_TargetCode
            End Get
            Set(ByVal value As String)
                m_TargetCode = value
            End Set
        End Property

        Public Property Target() As String
            Get
                Return m_Target
            End Get
            Set(ByVal value As String)
                m_Target = value
            End Set
        End Property

        Public Property YTitle() As String
            Get
                Return m_YTitle
            End Get
            Set(ByVal value As String)
                m_YTitle = value
            End Set
        End Property

        Public Property YMeasurement() As String
            Get
                Return m_YMeasurement
            End Get
            Set(ByVal value As String)
                m_YMeasurement = value
            End Set
        End Property

        ''' <summary>
        ''' YMin, YMax and YInterval are independent, so no setter checks that YMin is below YMax or
        ''' that YInterval is positive.
        ''' </summary>
        Public Property YMin() As Double
            Get
                Return m_YMin
            End Get
            Set(ByVal value As Double)
                m_YMin = value
            End Set
        End Property

        Public Property YMax() As Double
            Get
                Return m_YMax
            End Get
            Set(ByVal value As Double)
                m_YMax = value
            End Set
        End Property

        Public Property YInterval() As Double
            Get
                Return m_YInterval
            End Get
            Set(ByVal value As Double)
                m_YInterval = value
            End Set
        End Property

        Public Property XTitle() As String
            Get
                Return m_XTitle
            End Get
            Set(ByVal value As String)
                m_XTitle = value
            End Set
        End Property

        Public Property XMeasurement() As String
            Get
                Return m_XMeasurement
            End Get
            Set(ByVal value As String)
                m_XMeasurement = value
            End Set
        End Property

        Public Property XMin() As Double
            Get
                Return m_XMin
            End Get
            Set(ByVal value As Double)
                m_XMin = value
            End Set
        End Property

        Public Property XMax() As Double
            Get
                Return m_XMax
            End Get
            Set(ByVal value As Double)
                m_XMax = value
            End Set
        End Property

        Public Property XInterval() As Double
            Get
                Return m_XInterval
            End Get
            Set(ByVal value As Double)
                m_XInterval = value
            End Set
        End Property

        ''' <summary>
        ''' The parameterless LookupBase constructor runs implicitly before these assignments. The
        ''' model must not be Nothing, since its members are read directly.
        ''' </summary>
        Sub New(ByVal GrowthChartTypeModel As Model.Lookup.GrowthChartType)
            Me.m_LookupBase = GrowthChartTypeModel
            Me.m_ChartTypeCode = GrowthChartTypeModel.ChartTypeCode
            Me.m_Target = GrowthChartTypeModel.Target
            Me.m_TargetCode = GrowthChartTypeModel.TargetCode
            Me.m_YTitle = GrowthChartTypeModel.YTitle
            Me.m_YMeasurement = GrowthChartTypeModel.YMeasurement
            ' CDbl turns whatever numeric type the model uses for the bounds into Double, so the
            ' wrapper always exposes Double axis values.
            Me.m_YMin = CDbl(GrowthChartTypeModel.YMin)
            Me.m_YMax = CDbl(GrowthChartTypeModel.YMax)
            Me.m_YInterval = CDbl(GrowthChartTypeModel.YInterval)
            Me.m_XTitle = GrowthChartTypeModel.XTitle
            Me.m_XMeasurement = GrowthChartTypeModel.XMeasurement
            Me.m_XMin = CDbl(GrowthChartTypeModel.XMin)
            Me.m_XMax = CDbl(GrowthChartTypeModel.XMax)
            Me.m_XInterval = CDbl(GrowthChartTypeModel.XInterval)
        End Sub

        ''' <summary>
        ''' Nothing, or a wrapper with no model, gives Nothing. Otherwise only the ID goes into the
        ''' new model, and unlike the other lookup conversions, Name and the chart settings are left
        ''' at their defaults.
        ''' </summary>
        Public Overloads Shared Widening Operator CType(ByVal ExistingGrowthChartType As Tormevo.Clinic.ViewModel.Lookup.GrowthChartType) As Tormevo.Model.Lookup.GrowthChartType
            If ExistingGrowthChartType IsNot Nothing Then
                If ExistingGrowthChartType.LookupBaseModel IsNot Nothing Then
                    Return New Tormevo.Model.Lookup.GrowthChartType With {.ID = ExistingGrowthChartType.ID}
                End If
            End If

            Return Nothing
        End Operator

        ''' <summary>
        ''' Builds a fresh wrapper, so the axis values are snapshotted again from the model's
        ''' current state.
        ''' </summary>
        Public Overloads Shared Narrowing Operator CType(ByVal ExistingGrowthChartType As Tormevo.Model.Lookup.GrowthChartType) As Tormevo.Clinic.ViewModel.Lookup.GrowthChartType
            If ExistingGrowthChartType IsNot Nothing Then
                Return New Tormevo.Clinic.ViewModel.Lookup.GrowthChartType(ExistingGrowthChartType)
            End If
            Return Nothing
        End Operator

    End Class

End Namespace
