' Pairs one day of the week with the collection of default hours entries bound for that day.
Imports System.Collections.ObjectModel
Imports Tormevo.Framework.ViewModels

Public Class ClinicHoursVM
    Inherits ViewModelBase


    Public Property DayOfWeek As System.DayOfWeek

    Public Property Hours As ObservableCollection(Of ClinicDefaultHoursOfOperationVM)

End Class
