Imports System.Runtime.CompilerServices

Namespace Tormevo.Model

    ''' <summary>Writing images (scanned frames) to streams.</summary>
    Public Module ImageExtensions

        ''' <summary>Writes the image to the stream in the format; a JPEG at that quality (0 to 100).</summary>
        <Extension()>
        Public Sub CopyTo(Image As System.Drawing.Image, Stream As IO.Stream, Format As System.Drawing.Imaging.ImageFormat, Quality As Integer)
            Dim encoder = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders().FirstOrDefault(Function(e) e.FormatID = Format.Guid)
            If encoder Is Nothing OrElse Format.Guid <> System.Drawing.Imaging.ImageFormat.Jpeg.Guid Then
                Image.Save(Stream, Format)
                Return
            End If
            Using parameters As New System.Drawing.Imaging.EncoderParameters(1)
                parameters.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CLng(Quality))
                Image.Save(Stream, encoder, parameters)
            End Using
        End Sub

    End Module

End Namespace
