Namespace Tormevo.Model

    ''' <summary>
    ''' Family search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FamilySearch_Result

        Public Property CanNavigateToChildOrInfant As Boolean
        Public Property CanNavigateToFamilyFolder As Boolean
        Public Property CanNavigateToWoman As Boolean
        Public Property Family As Family
        Public Property FamilyID As Integer
        Public Property FirstName As String
        Public Property ID As Integer
        Public Property IsOnlineApplicant As Boolean
        Public Property LastName As String
        Public Property MiddleName As String
        Public Property Role As Object
        ''' <summary>The WIC category code of an individual result ("I" infant, "C" child, ...); empty for a family result.</summary>
        Public Property WicCategory As String
        Public Property WicID As Integer

    End Class

End Namespace
