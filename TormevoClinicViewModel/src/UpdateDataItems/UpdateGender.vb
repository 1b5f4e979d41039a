' Changes the gender of an individual who has only a child record, offering M or F as choices.
' Validate collects blocking errors and an informational message with the stored gender. Execute
' sends the change to the certification data service, and OnExecuteSuccess drops the cached child
' entry.
Imports Tormevo.Common
Imports Tormevo.Model

Namespace UpdateDataItems

    Public Class UpdateGender
        Inherits UpdateDataItemBase

        Public Overrides Function GetComboBox1Items() As List(Of BindingClasses.GeneralListItem)
            Dim myList = New List(Of BindingClasses.GeneralListItem)
            myList.Add(New BindingClasses.GeneralListItem() With {.ID = "M", .Description = "Male"})
            myList.Add(New BindingClasses.GeneralListItem() With {.ID = "F", .Description = "Female"})
            Return myList
        End Function

        Public Overrides Sub Validate()
            Dim woman As Woman = Nothing
            Try
                ' A failed lookup counts as no record, so this check adds an error only when a
                ' woman record is actually loaded.
                woman = Woman.LoadWoman(Me.IndividualID)
            Catch Ex As Exception
                'just swallow the exception, if record not found, that's OK!
            End Try

            If woman IsNot Nothing Then ValidationErrors.Add("Individual has a record in the Woman table. Can only change gender on an infant or child.")

            Dim Child As Child = Nothing

            ' Unlike the woman lookup, this call is not wrapped, so an exception here leaves
            ' Validate.
            Child = Child.LoadChild(Me.IndividualID)

            If Child Is Nothing Then
                ValidationErrors.Add("Individual has no record in the Child table. Can only change gender on an infant or child.")
            Else
                'add a validation warning showing old value for ease of reporting on a cert.
                ValidationMessages.Add("Current Gender in Database:" & Child.GenderValue)
            End If

            If Me.String1Value Is Nothing Or Me.String1Value = "" Then
                ValidationErrors.Add("A new Gender value must be specified to proceed")
            End If

            'additional data integrity checks here
            If Child IsNot Nothing Then
                ' This check runs only when a child was found; a stored F with a new value of F
                ' adds an error.
                If Child.GenderValue = Me.String1Value Then ValidationErrors.Add("Current gender matches new value being assigned. No action taken.")
            End If
        End Sub

        Public Overrides Function Execute() As Boolean
            Dim request As UpdateDataItemRequest = GetUpdateDataItemRequest(Tormevo.Model.SystemAlert.GenderChangeExecuted)
            Dim response As UpdateDataItemResponse
            response = DataServicesFactory.GetCertificationDataService().UpdateDataItem(request)

            ' Service messages are kept whether or not the update succeeded.
            Me.ExecutionLogItems.AddRange(response.Messages)
            Return response.Success
        End Function

        Public Overrides Sub OnExecuteSuccess()
            ' Removes the Child entry cached under this individual's ID, so the entry holding the
            ' old gender is not reused.
            Cache.Remove(GetType(Child), Me.IndividualID)
        End Sub
    End Class

End Namespace
