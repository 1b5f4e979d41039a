''' ----------------------------------------------------------------------------
''' <summary>Class CardHolderSummaryVM</summary>
''' <remarks>Used to display cardholders in patient search matching results</remarks>
''' ----------------------------------------------------------------------------
Public Class CardHolderSummaryVM

#Region "Member Variables"

  Private _cardHolder As Model.CardholderSummary

#End Region

#Region "Constructors"

  ''' <summary>
  ''' The same summary object is stored in both ViewSelectedDAO and CardholderSummary, so each
  ''' property refers to the one passed-in cardholder.
  ''' </summary>
  Public Sub New(sender As Object, _cardholder As Model.CardholderSummary)
    ViewSelectedDAO = _cardholder
    CardholderSummary = _cardholder

  End Sub

#End Region


#Region "Properties"

  Public Property ViewSelectedDAO As Object
  Public Property ViewSelectedVM As Object
  Public Property ActivePageIndex As Integer

  ''' <summary>
  ''' Gets or sets the cardholder directing binds view
  ''' and viewmodel property to data object property 
  ''' Assigned Viewmodel field value 
  ''' </summary>
  ''' <value>The CardHolder.</value>
  ''' <returns>The CardHolder.</returns>

  Public Property CardholderSummary() As Model.CardholderSummary
    Get
      Return _cardHolder
    End Get
    Set(ByVal value As Model.CardholderSummary)
      _cardHolder = value
    End Set
  End Property

  Public ReadOnly Property IsAddress As Boolean
    Get
      ' Returns False when the address is null, empty or only a comma after trimming, so " , "
      ' trims to "," and gives False.
      Return Not String.IsNullOrEmpty(CardholderSummary.ApSearchAddress) AndAlso Not CardholderSummary.ApSearchAddress.Trim() = ","
    End Get
  End Property

  Public ReadOnly Property DisplayDateOfBirth As String
    Get
      ' The date pattern and month names come from the current thread's culture, so the text
      ' depends on the user's locale.
      Dim dtfi As Globalization.DateTimeFormatInfo = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
      If CardholderSummary.ApSearchDOB IsNot Nothing Then
        ' Picks the most complete form the known parts allow. If day, month and year are all
        ' positive, it shows the full short date. If the day is missing, month 3 and year 1990
        ' give "March 1990" in an English culture. If only the year is known, it shows just the
        ' year. Any other mix, or a missing ApSearchDOB, falls through to an empty string.
        If (CardholderSummary.ApSearchDOBDay > 0) And (CardholderSummary.ApSearchDOBMonth > 0) And (CardholderSummary.ApSearchDOBYear > 0) Then
          Return CardholderSummary.ApSearchDOB.Value.ToString(dtfi.ShortDatePattern)
        ElseIf (CardholderSummary.ApSearchDOBDay Is Nothing) And (CardholderSummary.ApSearchDOBMonth > 0) And (CardholderSummary.ApSearchDOBYear > 0) Then
          Return String.Concat(dtfi.GetMonthName(CardholderSummary.ApSearchDOBMonth), " ", CardholderSummary.ApSearchDOBYear)
        ElseIf (CardholderSummary.ApSearchDOBDay Is Nothing) And (CardholderSummary.ApSearchDOBMonth Is Nothing) And (CardholderSummary.ApSearchDOBYear > 0) Then
          Return CardholderSummary.ApSearchDOBYear
        End If
      End If
      Return ""
    End Get
  End Property

  Public ReadOnly Property CanRetrieveOrDeleteCard As Boolean
    Get
      ' All three checks must pass: the deactivation was not voluntary, the status is "AC", and
      ' the termination reason code is not "VC".
      Return (Not CardholderSummary.ApSearchCardDeactReasonsVoluntary) And (CardholderSummary.ApSearchStatus = "AC") And Not CardholderSummary.ApSearchTermReasonCode = "VC"
    End Get
  End Property

  Public ReadOnly Property IsActiveIssued As Boolean
    Get
      ' The lookup is queried again on every read. The description must exactly equal the
      ' ReasonText of an active IssuedReason; Equals is case-sensitive.
      Return In_MemoryDb.EnsureActiveLookups(Of IssuedReason)(In_MemoryDb.IssuedReasons) _
             .Where(Function(c) c.Status = CardStatus.ACTIVE) _
              .Any(Function(c) c.ReasonText.Equals(CardholderSummary.ApSearchIssueReasonDescription))
    End Get
  End Property

  Public ReadOnly Property IsReissued As Boolean
    Get
      ' Uses the same rules as CanRetrieveOrDeleteCard, except that an active issue reason takes
      ' the place of the "AC" status check.
      Return (Not CardholderSummary.ApSearchCardDeactReasonsVoluntary) And IsActiveIssued And Not CardholderSummary.ApSearchTermReasonCode = "VC"
    End Get
  End Property

  Public ReadOnly Property HasCardStatus As Boolean
    Get
      Return Not String.IsNullOrEmpty(CardholderSummary.ApSearchCardStatus)
    End Get
  End Property

#End Region

End Class
