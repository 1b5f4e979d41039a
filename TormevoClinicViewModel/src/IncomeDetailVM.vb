' Wraps one IncomeDetail model for editing as a single income row. Each setter writes straight
' through to the model, marks the page dirty when the stored value actually changes, and raises
' PropertyChanged so a listening calculator can recompute totals. Proof and source wrappers are
' created from the model when first read. The frequency wrapper is built only by the model-taking
' constructor or by assignment. Choosing a new frequency also resets the row's Duration from that
' frequency's calculation factor.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup

''' <summary>
''' Represents a view model for income details related to a clinic contact.
''' </summary>
Public Class IncomeDetailVM
    Inherits ViewModelBase

#Region "   Private Fields"

    Private m_IncomeDetail As IncomeDetail
    Private m_IncomeProof As IncomeProof
    Private m_IncomeSource As IncomeSource
    Private m_IncomeFrequency As IncomeFrequencyVM
#End Region

#Region "Constructors/Destructors"

    ''' <summary>
    ''' Leaves the proof, source and frequency wrappers unset. Proof and source are built on first
    ''' read, while frequency stays Nothing until it is assigned.
    ''' </summary>
    Public Sub New()
        IncomeDetail = New IncomeDetail()
    End Sub

    Public Sub New(ByVal IncomeDetailModel As IncomeDetail)
        m_IncomeDetail = IncomeDetailModel
        m_IncomeFrequency = New IncomeFrequencyVM(IncomeDetailModel.IncomeFrequency)
        m_IncomeProof = New IncomeProof(IncomeDetailModel.IncomeProof)
        m_IncomeSource = New IncomeSource(IncomeDetailModel.IncomeSource)
    End Sub

#End Region

#Region "Public Properties"
    Public Property IncomeDetail As IncomeDetail
        Get
            Return m_IncomeDetail
        End Get
        Set(value As IncomeDetail)
            m_IncomeDetail = value
        End Set
    End Property

    Public Property IncomeProof As IncomeProof
        Get
            If (m_IncomeProof Is Nothing) Then
                m_IncomeProof = New IncomeProof(m_IncomeDetail.IncomeProof)
            End If
            Return m_IncomeProof
        End Get
        Set(value As IncomeProof)
            m_IncomeProof = value
            ' Setting Nothing clears the proof on the model too; otherwise the wrapper's model is
            ' stored.
            m_IncomeDetail.IncomeProof = If(m_IncomeProof Is Nothing, Nothing, m_IncomeProof.IncomeProofModel)
            PageIsDirty = True
            RaisePropertyChanged("IncomeProof")
        End Set
    End Property

    Public Property IncomeSource As IncomeSource
        Get
            If (m_IncomeSource Is Nothing) Then
                m_IncomeSource = New IncomeSource(m_IncomeDetail.IncomeSource)
            End If
            Return m_IncomeSource
        End Get
        Set(value As IncomeSource)
            m_IncomeSource = value
            ' Setting Nothing clears the source on the model as well; otherwise the wrapper's
            ' model is stored.
            m_IncomeDetail.IncomeSource = If(m_IncomeSource Is Nothing, Nothing, m_IncomeSource.IncomeSourceModel)
            PageIsDirty = True
            RaisePropertyChanged("IncomeSource")
        End Set
    End Property

    Public Property IncomeFrequency As IncomeFrequencyVM
        Get
            Return m_IncomeFrequency
        End Get
        Set(value As IncomeFrequencyVM)
            m_IncomeFrequency = value
            ' The model changes only when the frequency ID differs or a frequency is set where
            ' none existed. Picking the same ID swaps the wrapper but leaves the model, Duration
            ' and the dirty flag untouched.
            If (m_IncomeDetail.IncomeFrequency IsNot Nothing AndAlso value IsNot Nothing AndAlso m_IncomeDetail.IncomeFrequency.ID <> value.ID) OrElse
                (m_IncomeDetail.IncomeFrequency Is Nothing AndAlso value IsNot Nothing) Then
                m_IncomeDetail.IncomeFrequency = m_IncomeFrequency.IncomeFrequencyModel
                ' Duration is the calculation factor with its fraction dropped. For example, a
                ' factor of 4.33 gives 4 and 52 gives 52, overwriting any Duration entered by
                ' hand.
                m_IncomeDetail.Duration = CInt(Math.Truncate(m_IncomeFrequency.IncomeFrequencyModel.CalculationFactor))
                PageIsDirty = True
            ElseIf (m_IncomeDetail.IncomeFrequency IsNot Nothing AndAlso value Is Nothing) Then
                m_IncomeDetail.IncomeFrequency = Nothing
                m_IncomeDetail.Duration = 0
                PageIsDirty = True
            End If
            ' Always raised, so listeners refresh even when nothing changed.
            RaisePropertyChanged("IncomeFrequency", "Duration", "DoesHoursPerWeekNeedsToBeCollected")
        End Set
    End Property

    Public Property Amount As Decimal
        Get
            Return Me.m_IncomeDetail.Amount
        End Get
        Set(value As Decimal)
            ' The check uses the unrounded input. With 10.00 stored, setting 10.004 marks the page
            ' dirty even though 10.00 is stored again.
            Dim m_flag As Boolean = (Me.m_IncomeDetail.Amount <> value)
            Me.m_IncomeDetail.Amount = Math.Round(value, 2)
            If m_flag Then
                Me.PageIsDirty = True
            End If
            Me.RaisePropertyChanged("Amount")
        End Set
    End Property

    Public Property HoursPerWeek As Integer?
        Get
            Return Me.m_IncomeDetail.HoursPerWeek
        End Get
        Set(value As Integer?)
            Dim m_flag As Boolean = False
            ' Dirty when the value goes from null to set, from set to null, or between two
            ' different numbers.
            If ((Not Me.m_IncomeDetail.HoursPerWeek.HasValue AndAlso value.HasValue) OrElse ((Me.m_IncomeDetail.HoursPerWeek.HasValue AndAlso Not value.HasValue) OrElse (Me.m_IncomeDetail.HoursPerWeek.HasValue AndAlso value.HasValue AndAlso Not Me.m_IncomeDetail.HoursPerWeek.Value = value.Value))) Then
                m_flag = True
            End If
            Me.m_IncomeDetail.HoursPerWeek = value
            If m_flag Then
                Me.PageIsDirty = True
            End If
            Me.RaisePropertyChanged("HoursPerWeek")
        End Set
    End Property
    Public Property Duration As Integer
        Get
            Return m_IncomeDetail.Duration
        End Get
        Set(value As Integer)
            Dim m_flag As Boolean = False
            ' A Duration set here stands until the frequency is changed to a different ID, which
            ' overwrites it.
            If Not m_IncomeDetail.Duration = value Then
                m_flag = True
            End If
            m_IncomeDetail.Duration = value

            If m_flag Then
                Me.PageIsDirty = True
            End If
            Me.RaisePropertyChanged("Duration")
        End Set
    End Property

    Public ReadOnly Property DoesHoursPerWeekNeedsToBeCollected As Boolean
        Get
            Return m_IncomeDetail.ctIncomeFrequencyID = 1  'By default the Id =1 is for Hourly income frequency.
        End Get
    End Property
#End Region

End Class
