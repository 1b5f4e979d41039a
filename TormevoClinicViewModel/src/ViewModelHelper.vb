' Turns a byte array of encoded image data into a WPF BitmapImage read from an in-memory stream
' over those bytes.
Imports System.IO

Public Class ViewModelHelper
    Public Shared Function ConvertBase64ToImage(ByVal checkimage As Byte()) As Windows.Media.Imaging.BitmapImage
        Dim image() As Byte = checkimage
        Dim stream As New MemoryStream(image, 0, image.Length)
        stream.Write(image, 0, image.Length)
        ' The Write above leaves the position at the end, so it returns to zero for the decoder to
        ' start at the first byte.
        stream.Position = 0
        Dim bitmapImage As New Windows.Media.Imaging.BitmapImage
        bitmapImage.CacheOption = Windows.Media.Imaging.BitmapCacheOption.None
        bitmapImage.CreateOptions = Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
        bitmapImage.BeginInit()
        bitmapImage.StreamSource = stream
        bitmapImage.EndInit()
        Return bitmapImage
    End Function

End Class
