''' <summary>
''' The information of a family shown on the transfer and event screens.
''' </summary>
Public Class FamilyInformation
    Inherits ViewModelBase

    ''' <summary>Shows the family; IsEditable lets the screen change it, ShowClinic adds its clinic.</summary>
    Public Sub New(ByVal Family As Model.Family, ByVal IsEditable As Boolean, ByVal ShowClinic As Boolean)
        Me.Family = Family
        Me.IsEditable = IsEditable
        Me.ShowClinic = ShowClinic
    End Sub

    ''' <summary>The family shown.</summary>
    Public ReadOnly Property Family As Model.Family
    ''' <summary>True when the screen may change the family.</summary>
    Public ReadOnly Property IsEditable As Boolean
    ''' <summary>True when the family's clinic is shown too.</summary>
    Public ReadOnly Property ShowClinic As Boolean
End Class
