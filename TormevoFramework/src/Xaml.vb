Imports System.Text

Public NotInheritable Class Xaml
    ''' <summary>
    ''' This is a private constructor for a static class.
    ''' </summary>
    ''' <remarks>There is no reason to create instance
    ''' of a static class.</remarks>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Obtains a string based representation of the rich text.
    ''' </summary>
    ''' <param name="flowDocumentXml">Any rich text in Xml format.</param>
    ''' <returns>A string representation of the rich text.</returns>
    ''' <remarks>This removes the rich text formatting.</remarks>
    Public Shared Function GetTextFromFlowDocumentXml(flowDocumentXml As String) As String
        If String.IsNullOrWhiteSpace(flowDocumentXml) Then
            Return Nothing
        End If

        Dim docX = GetFlowDocumentFromXml(flowDocumentXml)
        If docX Is Nothing Then
            Return flowDocumentXml
        End If

        Return GetTextFromFlowDocument(docX)
    End Function

    ''' <summary>
    ''' Obtains the XAML representation of a rich text.
    ''' </summary>
    ''' <param name="flowDocumentXml">A string containing a valid Xml XAML
    ''' representation of the rich text.</param>
    ''' <returns>A valid parsed rich text.</returns>
    Public Shared Function GetFlowDocumentFromXml(flowDocumentXml As String) As System.Windows.Documents.FlowDocument
        Dim rc As System.Windows.Documents.FlowDocument = Nothing

        Try
            If Not String.IsNullOrEmpty(flowDocumentXml) AndAlso _
                flowDocumentXml.StartsWith("<FlowDocument") Then
                rc = System.Windows.Markup.XamlReader.Parse(flowDocumentXml)
            End If
        Catch ex As Exception
            If Not String.IsNullOrEmpty(flowDocumentXml) AndAlso _
                flowDocumentXml.StartsWith("<FlowDocument") Then
                Dim dataX As String = flowDocumentXml.Replace("CacheOption=""OnLoad""", "CacheOption=""OnDemand""")
                Try
                    rc = System.Windows.Markup.XamlReader.Parse(dataX)
                Catch ex2 As Exception
                    ' Do nothing
                    rc = Nothing
                End Try
            Else
                rc = Nothing
            End If
        End Try
        Return rc
    End Function

    Public Shared Function GetTextFromFlowDocument(doc As System.Windows.Documents.FlowDocument) As String
        Dim sb = New StringBuilder()
        Dim c = GetRunsAndParagraphs(doc)

        Dim r As System.Windows.Documents.Run
        Dim length = c.Count()
        Dim lastIndex = length - 1

        For i = 0 To length - 1
            r = TryCast(c.ElementAtOrDefault(i), System.Windows.Documents.Run)

            If (i = lastIndex AndAlso r Is Nothing) Then
                Exit For
            End If

            sb.Append(If(r Is Nothing, Environment.NewLine, r.Text))
        Next i

        Return sb.ToString()
    End Function

    Public Shared Function CompareDocumentXamls(docXaml1 As String, docXaml2 As String) As Boolean
        Return GetStrippedDownDocumentXaml(docXaml1) = GetStrippedDownDocumentXaml(docXaml2)
    End Function

    Private Shared Function GetStrippedDownDocumentXaml(docXaml As String) As String
        Dim rc As String = docXaml
        If (Not String.IsNullOrEmpty(docXaml)) Then
            rc = docXaml.Replace(" xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml""", "")
        End If
        Return rc
    End Function

    Private Shared Function GetRunsAndParagraphs(doc As System.Windows.Documents.FlowDocument) As IEnumerable(Of System.Windows.Documents.TextElement)
        Dim contents As New List(Of System.Windows.Documents.TextElement)()
        Dim ptr As System.Windows.Documents.TextPointer = doc.ContentStart

        While (ptr IsNot Nothing AndAlso Not ptr.CompareTo(doc.ContentEnd) > 0)

            If (ptr.GetPointerContext(System.Windows.Documents.LogicalDirection.Forward) = System.Windows.Documents.TextPointerContext.ElementEnd) Then
                Dim run As System.Windows.Documents.Run = TryCast(ptr.Parent, System.Windows.Documents.Run)

                If (run IsNot Nothing) Then
                    contents.Add(run)
                Else
                    Dim para As System.Windows.Documents.Paragraph = TryCast(ptr.Parent, System.Windows.Documents.Paragraph)
                    If (para IsNot Nothing) Then
                        contents.Add(para)
                    End If

                End If

            End If

            ptr = ptr.GetNextContextPosition(System.Windows.Documents.LogicalDirection.Forward)
        End While

        Return contents

    End Function

End Class
