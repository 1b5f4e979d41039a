' Wraps PregnancyBirthResult lookup items for display and keeps a shared, lazily built list of
' wrappers for every item in the current configuration. FindByID searches that shared list.
' Equality and hashing depend only on ID, so a separately built wrapper equals the cached one with
' the same ID.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class PregnancyBirthResultVM

    Private m_PregnancyBirthResult As PregnancyBirthResult

    ''' <summary>
    ''' Shared by all instances and built once on first access, so later changes to the
    ''' configuration's list are not reflected.
    ''' </summary>
    Private Shared m_PregnancyBirthResults As List(Of PregnancyBirthResultVM)

    Public Sub New(ByVal pregnancyBirthResult As PregnancyBirthResult)
        m_PregnancyBirthResult = pregnancyBirthResult
    End Sub


    Public ReadOnly Property DisplayName() As String
        Get
            Return If(m_PregnancyBirthResult IsNot Nothing, m_PregnancyBirthResult.Name, String.Empty)
        End Get
    End Property

    Public Property ID() As Integer
        Get
            Return If(m_PregnancyBirthResult IsNot Nothing, m_PregnancyBirthResult.ID, 0)
        End Get
        Set(ByVal value As Integer)
            ' The setter writes through to the model and assumes one is present.
            m_PregnancyBirthResult.ID = value
        End Set
    End Property

    Public Shared ReadOnly Property PregnancyBirthResults() As IList(Of PregnancyBirthResultVM)
        Get
            If m_PregnancyBirthResults Is Nothing Then
                m_PregnancyBirthResults = (From Item In Configuration.Current.PregnancyBirthResults
                                      Select New PregnancyBirthResultVM(Item)).ToList
            End If
            Return m_PregnancyBirthResults
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no item has the given ID; on duplicates the first in configuration
    ''' order wins.
    ''' </summary>
    Public Shared Function FindByID(ByVal ID As Integer) As PregnancyBirthResultVM
        Return ( _
                   From _Item In PregnancyBirthResults _
                   Where _Item.ID = ID).FirstOrDefault()
    End Function

    Public ReadOnly Property PregnancyBirthResultObj() As PregnancyBirthResult
        Get
            Return m_PregnancyBirthResult
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse Not TypeOf obj Is PregnancyBirthResultVM Then
            Return False
        End If

        Dim pregnancyBirthResult As PregnancyBirthResultVM = DirectCast(obj, PregnancyBirthResultVM)

        Return pregnancyBirthResult.ID = Me.ID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return ID.GetHashCode
    End Function
End Class
