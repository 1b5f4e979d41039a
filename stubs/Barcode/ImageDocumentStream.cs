// Stand-in for the barcode label library's ImageDocumentStream: an image of a given size (in
// 1/96 inch units) and resolution that fills, text and other images are drawn on. Drawing is
// collected with WPF; Commit renders it and the stream then holds the PNG. Print sends the image
// to the printer named at construction.
using System;
using System.IO;
using System.Linq;
using System.Printing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Barcode
{
    public class ImageDocumentStream : MemoryStream
    {
        private readonly string _printerName;
        private readonly double _dpiX;
        private readonly double _dpiY;
        private DrawingGroup _drawing = new DrawingGroup();
        private Typeface _typeface = new Typeface("Courier New");
        private double _fontSize = 12;

        public ImageDocumentStream(double width, double height, double dpiX, double dpiY)
            : this(null, width, height, dpiX, dpiY)
        {
        }

        public ImageDocumentStream(string printerName, double width, double height, double dpiX, double dpiY)
        {
            _printerName = printerName;
            Width = width;
            Height = height;
            // A print ticket without a resolution gives 0: draw at screen resolution then.
            _dpiX = dpiX > 0 ? dpiX : 96;
            _dpiY = dpiY > 0 ? dpiY : 96;
        }

        public double Width { get; }
        public double Height { get; }

        /// <summary>Fills the image from origin to its far corner with an ARGB colour.</summary>
        public void FillRectangle(int argb, Point origin)
        {
            Draw(dc => dc.DrawRectangle(new SolidColorBrush(ToColor(argb)), null, new Rect(origin, new Point(Width, Height))));
        }

        /// <summary>Draws the srcRect part of another image into destRect.</summary>
        public void DrawImage(ImageDocumentStream source, Rect destRect, Rect srcRect)
        {
            var part = new CroppedBitmap(source.Render(), ToPixels(srcRect, source._dpiX, source._dpiY));
            Draw(dc => dc.DrawImage(part, destRect));
        }

        /// <summary>Takes the font from a font file in the program's folder.</summary>
        public void SetEmbeddedFont(string fileName, double size, bool bold)
        {
            var family = Fonts.GetFontFamilies(new Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))).First();
            SetFont(family, size, bold);
        }

        public void SetFont(string familyName, double size, bool bold)
        {
            SetFont(new FontFamily(familyName), size, bold);
        }

        public Size MeasureString(string text, Size maxSize)
        {
            var formatted = Format(text, Brushes.Black);
            formatted.MaxTextWidth = maxSize.Width;
            formatted.MaxTextHeight = maxSize.Height;
            return new Size(formatted.WidthIncludingTrailingWhitespace, formatted.Height);
        }

        public void DrawString(string text, int argb, double x, double y)
        {
            var formatted = Format(text, new SolidColorBrush(ToColor(argb)));
            Draw(dc => dc.DrawText(formatted, new Point(x, y)));
        }

        /// <summary>Turns every pixel of the area drawn so far black or white: black where its
        /// brightness (0-255) is at most the threshold.</summary>
        public void ApplyMonochromeFilter(Size size, int threshold)
        {
            var bitmap = new FormatConvertedBitmap(Render(), PixelFormats.Bgra32, null, 0);
            var stride = bitmap.PixelWidth * 4;
            var pixels = new byte[stride * bitmap.PixelHeight];
            bitmap.CopyPixels(pixels, stride, 0);
            for (var i = 0; i < pixels.Length; i += 4)
            {
                var brightness = (pixels[i] + pixels[i + 1] + pixels[i + 2]) / 3;
                var value = brightness <= threshold ? (byte)0 : (byte)255;
                pixels[i] = pixels[i + 1] = pixels[i + 2] = value;
                pixels[i + 3] = 255;
            }
            var filtered = BitmapSource.Create(bitmap.PixelWidth, bitmap.PixelHeight, _dpiX, _dpiY, PixelFormats.Bgra32, null, pixels, stride);
            _drawing = new DrawingGroup();
            Draw(dc => dc.DrawImage(filtered, new Rect(size)));
        }

        /// <summary>Renders what was drawn and replaces the stream's content with it as PNG.</summary>
        public void Commit()
        {
            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(Render()));
            SetLength(0);
            encoder.Save(this);
            Seek(0, SeekOrigin.Begin);
        }

        /// <summary>Prints the image with the given margin on the printer named at construction.</summary>
        public bool Print(Thickness margin)
        {
            var image = new Image { Source = Render(), Width = Width, Height = Height, Margin = margin };
            var page = new Size(Width + margin.Left + margin.Right, Height + margin.Top + margin.Bottom);
            image.Measure(page);
            image.Arrange(new Rect(page));
            using (var server = new LocalPrintServer())
            using (var queue = server.GetPrintQueue(_printerName))
            {
                PrintQueue.CreateXpsDocumentWriter(queue).Write(image);
            }
            return true;
        }

        private void SetFont(FontFamily family, double size, bool bold)
        {
            _typeface = new Typeface(family, FontStyles.Normal, bold ? FontWeights.Bold : FontWeights.Normal, FontStretches.Normal);
            _fontSize = size;
        }

        private FormattedText Format(string text, Brush brush)
        {
            return new FormattedText(text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, _typeface, _fontSize, brush, _dpiX / 96);
        }

        private void Draw(Action<DrawingContext> action)
        {
            using (var dc = _drawing.Append())
            {
                action(dc);
            }
        }

        private BitmapSource Render()
        {
            var visual = new DrawingVisual();
            using (var dc = visual.RenderOpen())
            {
                dc.DrawDrawing(_drawing);
            }
            var bitmap = new RenderTargetBitmap(
                (int)Math.Ceiling(Width * _dpiX / 96), (int)Math.Ceiling(Height * _dpiY / 96), _dpiX, _dpiY, PixelFormats.Pbgra32);
            bitmap.Render(visual);
            return bitmap;
        }

        private static Int32Rect ToPixels(Rect rect, double dpiX, double dpiY)
        {
            return new Int32Rect((int)(rect.X * dpiX / 96), (int)(rect.Y * dpiY / 96), (int)(rect.Width * dpiX / 96), (int)(rect.Height * dpiY / 96));
        }

        private static Color ToColor(int argb)
        {
            return Color.FromArgb((byte)(argb >> 24), (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb);
        }
    }
}
