// Stand-in for PdfSharp.Wrapper: a flow document is a sequence of paragraphs of text that
// MediumHelper saves in a given format (PDF here, written with iTextSharp).
using System;
using System.Collections.Generic;
using System.IO;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace PdfSharp.Wrapper
{
    public enum FlowDocumentMimeType
    {
        PDF
    }

    public interface IFlowDocument
    {
        /// <summary>The paragraphs of the document, in reading order.</summary>
        IList<string> Paragraphs { get; }
    }

    public class FlowDocument : IFlowDocument, IDisposable
    {
        public IList<string> Paragraphs { get; } = new List<string>();

        public void Dispose()
        {
        }
    }

    public static class MediumHelper
    {
        /// <summary>Writes the document to the stream in the given format; the stream stays open.</summary>
        public static void Save(IFlowDocument document, FlowDocumentMimeType mimeType, Stream stream)
        {
            var pdf = new Document(PageSize.Letter);
            var writer = PdfWriter.GetInstance(pdf, stream);
            writer.CloseStream = false;
            pdf.Open();
            foreach (var paragraph in document.Paragraphs)
            {
                pdf.Add(new Paragraph(paragraph));
            }
            // A PDF needs at least one page content: an empty document gets an empty paragraph.
            if (document.Paragraphs.Count == 0) pdf.Add(new Paragraph(" "));
            pdf.Close();
        }
    }
}
