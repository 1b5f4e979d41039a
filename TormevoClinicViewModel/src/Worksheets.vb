Imports System.IO

''' <summary>
''' The worksheets printed during vendor monitoring: one PDF document with the visit type, the
''' worksheets chosen to print (each with its comments), the individuals selected for the visit and
''' the visit's comments.
''' </summary>
Public Module Worksheets

    ''' <summary>The monitoring visit worksheet as PDF bytes.</summary>
    Public Function PrintMonitoringVisit(ByVal PrintDocuments As List(Of PrintDocument), ByVal Comments As String, ByVal SelectedIndividuals As List(Of Tormevo.Model.Individual), ByVal VisitType As String) As Byte()
        Using _Document As New PdfSharp.Wrapper.FlowDocument()
            _Document.Paragraphs.Add("Monitoring Visit" & If(String.IsNullOrEmpty(VisitType), String.Empty, " - " & VisitType))
            For Each _PrintDocument In If(PrintDocuments, New List(Of PrintDocument))
                _Document.Paragraphs.Add(If(String.IsNullOrEmpty(_PrintDocument.Title), _PrintDocument.FileName, _PrintDocument.Title))
                If Not String.IsNullOrEmpty(_PrintDocument.Comments) Then _Document.Paragraphs.Add(_PrintDocument.Comments)
            Next
            If SelectedIndividuals IsNot Nothing AndAlso SelectedIndividuals.Count > 0 Then
                _Document.Paragraphs.Add("Individuals")
                For Each _Individual In SelectedIndividuals
                    _Document.Paragraphs.Add(String.Format("{0} ({1})", Tormevo.Model.Individual.FormatName(_Individual.FirstName, _Individual.MiddleName, _Individual.LastName), _Individual.ParticipantID))
                Next
            End If
            If Not String.IsNullOrEmpty(Comments) Then
                _Document.Paragraphs.Add("Comments")
                _Document.Paragraphs.Add(Comments)
            End If
            Using _Stream As New MemoryStream()
                PdfSharp.Wrapper.MediumHelper.Save(_Document, PdfSharp.Wrapper.FlowDocumentMimeType.PDF, _Stream)
                Return _Stream.ToArray()
            End Using
        End Using
    End Function

End Module
