Namespace Tormevo.Model

    ''' <summary>
    ''' Algorithm record, as the view models read it.
    ''' </summary>
    Public Class Algorithm
        Inherits ModelBase

        Public Property AlgorithmDisplay As String
        Public Property AlgorithmStack As List(Of AlgorithmStack)
        Public Property CommentThreadID As Integer?
        Public Property Name As String
        Public Property ctAlgorithmDomainID As Integer


        Public Shared Function GetByID(ID As Integer) As Algorithm
            Return DataServicesFactory.GetFinanceDataService().GetAlgorithm(ID)
        End Function

        Public Shared Function GetAlgorithmsByAlgorithmDomainID(DomainID As Lookup.AlgorithmDomain.Domain) As List(Of Algorithm)
            Return DataServicesFactory.GetFinanceDataService().GetAlgorithmsByAlgorithmDomainID(DomainID, False)
        End Function

        ''' <summary>The names of the domain's algorithms, by ID.</summary>
        Public Shared Function GetNamesByAlgorithmDomainID(DomainID As Lookup.AlgorithmDomain.Domain) As Dictionary(Of Integer, String)
            Return GetAlgorithmsByAlgorithmDomainID(DomainID).ToDictionary(Function(a) a.ID, Function(a) a.Name)
        End Function

        ''' <summary>As GetNamesByAlgorithmDomainID, with the server's built-in (custom) calculations of the domain too.</summary>
        Public Shared Function GetNamesByAlgorithmDomainIDIncludeCustom(DomainID As Lookup.AlgorithmDomain.Domain) As Dictionary(Of Integer, String)
            Return DataServicesFactory.GetFinanceDataService().GetAlgorithmsByAlgorithmDomainID(DomainID, True).ToDictionary(Function(a) a.ID, Function(a) a.Name)
        End Function

        ''' <summary>The formula of the algorithm as shown to the user; "N/A" when there is no such algorithm.</summary>
        Public Shared Function GetFormula(ID As Integer) As String
            Dim found As Algorithm = If(ID > 0, GetByID(ID), Nothing)
            Return If(found IsNot Nothing AndAlso Not String.IsNullOrEmpty(found.AlgorithmDisplay), found.AlgorithmDisplay, "N/A")
        End Function

        ''' <summary>True when another algorithm of the domain already has the name (in any case).</summary>
        Public Shared Function IsDuplicateName(Name As String, DomainID As Lookup.AlgorithmDomain.Domain) As Boolean
            Return GetAlgorithmsByAlgorithmDomainID(DomainID).Any(Function(a) String.Equals(a.Name?.Trim(), Name?.Trim(), StringComparison.OrdinalIgnoreCase))
        End Function

        Public Shared Sub DeleteByID(ID As Integer)
            DataServicesFactory.GetFinanceDataService().DeleteAlgorithm(ID)
        End Sub

        ''' <summary>False, with Message saying why, when the algorithm has no name or no formula.</summary>
        Public Function Validate(ByRef Message As String) As Boolean
            If String.IsNullOrWhiteSpace(Name) Then
                Message = "The calculation needs a name."
            ElseIf AlgorithmStack Is Nothing OrElse AlgorithmStack.Count = 0 Then
                Message = "The calculation needs a formula."
            Else
                Return True
            End If
            Return False
        End Function

        Public Sub Save()
            ID = DataServicesFactory.GetFinanceDataService().SaveAlgorithm(Me)
        End Sub

    End Class

End Namespace
