' Wraps one income history record from the model for display. The constructor copies its scalar
' fields, and read-only properties turn coded IDs into display text. Income and adjunct detail
' lists load lazily and together: the first read of either list calls LoadDetails, which fetches
' all details through the model and wraps each one. A comment thread view model is built on first
' read, and scanned documents open through a command that relies on the scanning dialogs view
' model given to the constructor.
Imports System.Windows.Input

Public Class IncomeHistoryItemVM
    Inherits ViewModelBase

    Public Property IncomeHistoryItem As Model.IncomeHistoryItem

    Public Property IncomeContactID As Int32
    Public Property ContactDate As DateTime
    Public Property FamilyCount As Int32
    Public Property ExpectedInfantCount As Int32?
    'calculated property calculates from the above two fields
    Public ReadOnly Property TotalFamilyCount As Int32
        Get
            ' A missing infant count counts as zero. For example, 3 family members with 2 expected
            ' infants gives 5; with no infant value it gives 3.
            Return FamilyCount + If(Not ExpectedInfantCount.HasValue, 0, ExpectedInfantCount.Value)
        End Get
    End Property
    Public Property TotalIncome As Decimal?
    Public Property ctTotalIncomeFrequencyID As Int32?
    Public ReadOnly Property TotalIncomeFrequency As String
        Get
            ' With no ID the property returns an empty string. Otherwise the name comes from the
            ' first configured frequency whose ID matches.
            If Not ctTotalIncomeFrequencyID.HasValue Then
                Return String.Empty
            End If
            Return (From _Item In ConfigurationVM.TotalIncomeFrequencies Where _Item.ID = ctTotalIncomeFrequencyID Select _Item).First.Name
        End Get
    End Property
    Public Property lkZeroIncomeReasonID As Int32?
    Public ReadOnly Property ZeroIncomeReason As String
        Get
            ' Same pattern as the frequency text: no reason ID yields an empty string, otherwise
            ' the name of the first configured reason with that ID.
            If Not lkZeroIncomeReasonID.HasValue Then
                Return String.Empty
            End If
            Return (From _Item In ConfigurationVM.ZeroIncomeReasons Where _Item.ID = lkZeroIncomeReasonID Select _Item).First.Name
        End Get
    End Property
    Public Property FamilyEligible As Boolean?
    Public Property SelfDeclaredIncome As Decimal?
    Public Property SelfDeclaredIncomeRange As SelfDeclaredIncomeRangeVM
    Public ReadOnly Property SelfDeclaredIncomeRangeText As String
        Get
            ' With no range selected the text is empty, so bindings show nothing.
            Return If(SelfDeclaredIncomeRange IsNot Nothing, SelfDeclaredIncomeRange.RangeText, String.Empty)
        End Get
    End Property
    Private m_ScanningDialogsVM As ScanningDialogsControlVM
    ''' <summary>
    ''' Both lists stay Nothing until LoadDetails runs, and that method always fills them together.
    ''' </summary>
    Private Property m_IncomeDetails As List(Of IncomeDetailVM)
    Private Property m_AdjunctDetails As List(Of AdjunctDetailVM)
    Private m_ThreadedCommentsVM As ThreadedComments

    Public ReadOnly Property IncomeDetails As List(Of IncomeDetailVM)
        Get
            ' Nothing means not yet loaded. Loading also fills the adjunct list, and the loaded
            ' lists are reused until LoadDetails is called again.
            If (m_IncomeDetails Is Nothing) Then
                LoadDetails()
            End If
            Return m_IncomeDetails
        End Get
    End Property

    Public ReadOnly Property IsHoursPerWeekAvailableForHistoryItem As Boolean
        Get
            If IncomeDetails IsNot Nothing Then
                ' True when at least one detail has positive weekly hours. Reading this property
                ' triggers the detail load.
                Return IncomeDetails.Any(Function(_I) (_I.HoursPerWeek.HasValue AndAlso _I.HoursPerWeek.Value > 0))
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property AdjunctDetails As List(Of AdjunctDetailVM)
        Get
            If (m_AdjunctDetails Is Nothing) Then
                LoadDetails()
            End If
            Return m_AdjunctDetails
        End Get
    End Property
    Public ReadOnly Property HasScannedDocuments As Boolean
        Get
            If IncomeHistoryItem IsNot Nothing AndAlso
                IncomeHistoryItem.ScannedDocuments IsNot Nothing AndAlso
                IncomeHistoryItem.ScannedDocuments.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property ScannedDocumentListCommand As ICommand
        Get
            ' A new command is created on each read. It can run only when the security check for
            ' scan viewing passes, and whether any documents exist is passed into that check.
            Return New RelayCommand(AddressOf OnScannedDocumentList, Function(o As Object) SecurityManager.HasAccess(Model.UserPermission.ViewScans, HasScannedDocuments))
        End Get
    End Property
    Private Sub OnScannedDocumentList(param As Object)
        m_ScanningDialogsVM.AppPermissionCode = Model.UserPermission.ViewScans
        ' The documents are copied into a fresh income contact's list, so the dialog receives them
        ' in that list form.
        Dim Parent As New Model.IncomeContact
        IncomeHistoryItem.ScannedDocuments.ForEach(Sub(Doc) Parent.ScannedDocuments.Add(Doc))
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(Parent.ScannedDocuments, Nothing, Nothing)
    End Sub
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' With a thread ID, the comments view model points at that existing thread by ID;
                ' without one it starts empty. Either way it is cached after the first read.
                If IncomeHistoryItem.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread With {.ID = IncomeHistoryItem.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
    Public Sub LoadDetails()
        ' Details must be fetched into the model before they are wrapped. Each call rebuilds both
        ' wrapper lists from scratch.
        IncomeHistoryItem.GetIncomeContactAllDetails()
        m_IncomeDetails = IncomeHistoryItem.IncomeDetails.Select(Function(_ID) New IncomeDetailVM(_ID)).ToList
        m_AdjunctDetails = IncomeHistoryItem.AdjunctDetails.Select(Function(_AD) New AdjunctDetailVM(_AD)).ToList
    End Sub

    Public Sub New(Item As Model.IncomeHistoryItem, Optional ScanningDialogsVM As ScanningDialogsControlVM = Nothing)
        MyBase.New()

        Me.ContactDate = Item.ContactDate
        Me.IncomeHistoryItem = Item
        Me.IncomeContactID = Item.IncomeContactID
        Me.FamilyCount = Item.FamilyCount
        Me.ExpectedInfantCount = Item.ExpectedInfantCount
        Me.TotalIncome = Item.TotalIncome
        Me.ctTotalIncomeFrequencyID = Item.ctTotalIncomeFrequencyID
        Me.FamilyEligible = Item.FamilyEligible
        Me.lkZeroIncomeReasonID = Item.lkZeroIncomeReasonID
        Me.SelfDeclaredIncome = Item.SelfDeclaredIncome
        m_ScanningDialogsVM = ScanningDialogsVM
        ' A range view model is created only for a positive range ID. Zero or a missing ID leaves
        ' it Nothing, so the range text comes out empty.
        If Item.SelfDeclaredIncomeRangeID.HasValue AndAlso Item.SelfDeclaredIncomeRangeID.Value > 0 Then
            SelfDeclaredIncomeRange = New SelfDeclaredIncomeRangeVM With {.SelfDeclaredIncomeRange = Item.SelfDeclaredIncomeRange}
        End If
    End Sub
End Class
