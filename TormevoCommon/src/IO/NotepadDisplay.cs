using System;
using System.Diagnostics;
using System.IO;

namespace Tormevo.Common.IO
{
    /// <summary>
    /// Shows a text in the system's text editor (Notepad): the text is written to a file of the given
    /// name in a folder of its own under the temporary folder, and that file is opened.
    /// </summary>
    public static class NotepadDisplay
    {
        /// <summary>
        /// Writes the text to a temporary file named after fileName and opens it in Notepad.
        /// Returns null when it was shown, else a description of what went wrong.
        /// </summary>
        public static string Display(string text, string fileName)
        {
            try
            {
                var folder = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Tormevo", Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(folder);
                var name = string.IsNullOrEmpty(fileName) ? "Detail.txt" : System.IO.Path.GetFileName(fileName);
                var path = System.IO.Path.Combine(folder, name);
                File.WriteAllText(path, text ?? string.Empty);
                Process.Start(new ProcessStartInfo("notepad.exe", "\"" + path + "\"") { UseShellExecute = false });
                return null;
            }
            catch (Exception ex)
            {
                return "Unable to display the file " + fileName + ": " + ex.Message;
            }
        }
    }
}
