' Changes the WIC category of an applicant. GetComboBox1Items lists only the categories that fit
' the individual: the women's categories when a Woman record loads, and the infant and child
' categories when a Child record loads. Validate finds the newest application and stores its ID in
' ApplicationID. It also requires that application to be open and a category to be chosen. Execute
' sends the request with the UpdateApplicantCategory alert.
Imports Tormevo
Imports Tormevo.Clinic.ViewModel.UpdateDataItems
Imports Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses
Imports Tormevo.Framework


Public Class UpdateApplicantCategory
    Inherits UpdateDataItemBase

    Public Sub New()
        MyBase.New()
        ' The choices depend on who the individual is, so the list is marked to be rebuilt
        ' whenever the participant changes.
        RefreshComboBox1OnParticipantIDChange = True
    End Sub


    Public Overrides Function GetComboBox1Items() As System.Collections.Generic.List(Of BindingClasses.GeneralListItem)
        Dim ComboBox1Items As List(Of GeneralListItem) = New List(Of GeneralListItem)
        ' An unset Integer IndividualID is 0, which equals Nothing here, so having no participant
        ' gives an empty list.
        If Me.IndividualID = Nothing Then
            Return ComboBox1Items
        End If

        Dim AllLongCats As IList(Of Model.Lookup.WICCategory) = Model.Configuration.Current.WICCategories

        'check the db for what kind of participant this is/was..only return proper list

        'check if Woman and return pregnant and other women's choices
        Dim aWoman As Model.Woman = Nothing
        Dim aChild As Model.Child = Nothing

        ' A load that throws passes its error on to the caller.
        Try
            aWoman = Model.Woman.LoadWoman(Me.IndividualID)
        Catch ex As Exception
            Throw
        End Try
        Try
            aChild = Model.Child.LoadChild(Me.IndividualID)
        Catch ex As Exception
            Throw
        End Try

        ' Each configured category is tested against both records. When both loads return a
        ' record, both sets are offered; when both return Nothing, none are offered.
        For Each _Item In AllLongCats

            Dim BuildItem As Boolean = False
            If Not aWoman Is Nothing Then
                ' Category codes are matched against the names of the WicCategory enum members.
                If _Item.CategoryCode = Model.WicCategory.Pregnant.ToString OrElse _Item.CategoryCode = Model.WicCategory.Breastfeeding.ToString OrElse _Item.CategoryCode = Model.WicCategory.NonBreastfeeding.ToString Then
                    BuildItem = True
                End If
            End If

            If Not aChild Is Nothing Then
                If _Item.CategoryCode = Model.WicCategory.Infant.ToString OrElse _Item.CategoryCode = Model.WicCategory.Child.ToString Then
                    BuildItem = True
                End If
            End If

            If BuildItem = True Then
                ' The ID is the category code. The text shows the name followed by the code in
                ' brackets, with no space: name N and code C give "N(C)".
                ComboBox1Items.Add(New GeneralListItem With {.ID = _Item.CategoryCode, .Description = _Item.Name & "(" & _Item.CategoryCode & ")"})
            End If
        Next

        Return ComboBox1Items
    End Function

    Public Overrides Sub Validate()
        Dim individual As Model.Individual = Model.Family.GetIndividual(Me.IndividualID)
        If individual Is Nothing Then
            ValidationErrors.Add("Participant has no Individual record and cannot be updated using this screen.")
        Else
            Dim apps As List(Of Model.Application) = individual.GetApplications()
            If Not apps.Any Then
                ValidationErrors.Add("Participant has no applicant record and cannot be updated using this screen.")
            Else
                ' Picks the newest application by ApplicationDate, with CreatedDate and then ID
                ' breaking ties.
                Dim application = (From a In apps Order By a.ApplicationDate Descending, a.CreatedDate Descending, a.ID Descending).First
                ' ApplicationID is set before the status check, so it is filled even when the
                ' open-status error is added.
                ApplicationID = application.ID
                If (application.ApplicationStatusID <> Model.ApplicationStatusType.Open) Then
                    ValidationErrors.Add("Participant is not in applicant status and cannot be updated using this screen.")
                End If
            End If
        End If
        ' This check runs whatever happened above, so all problems are reported together.
        If String.IsNullOrEmpty(Me.String1Value) Then ValidationErrors.Add("Category Not Specified.")
    End Sub

    Public Overrides Function Execute() As Boolean
        Dim request As Model.UpdateDataItemRequest = Me.GetUpdateDataItemRequest(Model.SystemAlert.UpdateApplicantCategory)
        Dim response = Model.DataServicesFactory.GetCertificationDataService().UpdateDataItem(request)
        ExecutionLogItems.AddRange(response.Messages)
        Return response.Success
    End Function

End Class
