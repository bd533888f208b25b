// Stand-in for Data Dynamics' ActiveReports PDF export (DataDynamics.ActiveReports.Export.Pdf),
// which can't be had here: the document's pages are drawn with PDFsharp, with the fonts read
// from the DejaVu TrueType files where PDFsharp can't ask Windows for them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace DataDynamics.ActiveReports.Export.Pdf
{
    public enum ImageQuality
    {
        Lowest,
        Medium,
        Highest
    }

    public class PdfExport
    {
        private const string FontFolder = "/usr/share/fonts/truetype/dejavu";

        static PdfExport()
        {
            if (GlobalFontSettings.FontResolver == null && Directory.Exists(FontFolder))
            {
                GlobalFontSettings.FontResolver = new DejaVuFontResolver();
            }
        }

        public PdfExport()
        {
            ImageQuality = ImageQuality.Medium;
        }

        /// <summary>
        /// Highest keeps pictures lossless (PNG); the others store them as JPEG.
        /// </summary>
        public ImageQuality ImageQuality { get; set; }

        public void Export(global::DataDynamics.ActiveReports.Document.Document document, string filePath)
        {
            List<MemoryStream> imageStreams = new List<MemoryStream>();
            PdfDocument pdf = new PdfDocument();
            foreach (global::DataDynamics.ActiveReports.Document.Page page in document.Pages)
            {
                PdfPage pdfPage = pdf.AddPage();
                pdfPage.Width = XUnit.FromInch(document.PageWidth);
                pdfPage.Height = XUnit.FromInch(document.PageHeight);
                using (XGraphics graphics = XGraphics.FromPdfPage(pdfPage))
                {
                    foreach (global::DataDynamics.ActiveReports.Document.PageItem item in page.Items)
                    {
                        XRect bounds = new XRect(item.Bounds.X * 72, item.Bounds.Y * 72, item.Bounds.Width * 72, item.Bounds.Height * 72);
                        Picture picture = item.Control as Picture;
                        if (picture != null && picture.Image != null)
                        {
                            DrawPicture(graphics, picture, bounds, imageStreams);
                        }
                        else if (item.Control is Label && !string.IsNullOrEmpty(item.Text))
                        {
                            DrawText(graphics, item.Text, document.StyleSheet.GetCss("Normal") + ";" + ((Label)item.Control).Style, bounds);
                        }
                    }
                }
            }
            pdf.Save(filePath);
            foreach (MemoryStream stream in imageStreams)
            {
                stream.Dispose();
            }
        }

        private void DrawPicture(XGraphics graphics, Picture picture, XRect bounds, List<MemoryStream> imageStreams)
        {
            MemoryStream stream = new MemoryStream();
            picture.Image.Save(stream, ImageQuality == ImageQuality.Highest ? ImageFormat.Png : ImageFormat.Jpeg);
            stream.Position = 0;
            imageStreams.Add(stream);
            XImage image = XImage.FromStream(stream);
            if (picture.SizeMode == SizeModes.Zoom)
            {
                // The whole image, as large as fits, centred.
                double scale = Math.Min(bounds.Width / picture.Image.Width, bounds.Height / picture.Image.Height);
                double width = picture.Image.Width * scale;
                double height = picture.Image.Height * scale;
                bounds = new XRect(bounds.X + (bounds.Width - width) / 2, bounds.Y + (bounds.Height - height) / 2, width, height);
            }
            graphics.DrawImage(image, bounds);
        }

        private static void DrawText(XGraphics graphics, string text, string css, XRect bounds)
        {
            string family = "Arial";
            double size = 10;
            XFontStyle style = XFontStyle.Regular;
            XStringFormat format = new XStringFormat();
            format.LineAlignment = XLineAlignment.Near;
            XColor color = XColors.Black;
            // Only the declarations below are read, so a label's background-color or
            // vertical-align has no effect in this stub, unlike the ActiveReports export, which
            // applies the control's whole style.
            foreach (string declaration in css.Split(';'))
            {
                int colon = declaration.IndexOf(':');
                if (colon < 0) continue;
                string name = declaration.Substring(0, colon).Trim().ToLowerInvariant();
                string value = declaration.Substring(colon + 1).Trim();
                switch (name)
                {
                    case "font-family":
                        family = value;
                        break;
                    case "font-size":
                        size = double.Parse(value.Replace("pt", ""), System.Globalization.CultureInfo.InvariantCulture);
                        break;
                    case "font-weight":
                        style = value == "bold" ? style | XFontStyle.Bold : style & ~XFontStyle.Bold;
                        break;
                    case "font-style":
                        style = value == "italic" ? style | XFontStyle.Italic : style & ~XFontStyle.Italic;
                        break;
                    case "text-decoration":
                        style = value == "underline" ? style | XFontStyle.Underline : style & ~XFontStyle.Underline;
                        break;
                    case "text-align":
                        format.Alignment = value == "center" ? XStringAlignment.Center : value == "right" ? XStringAlignment.Far : XStringAlignment.Near;
                        break;
                    case "color":
                        color = XColor.FromArgb(ColorTranslator.FromHtml(value).ToArgb());
                        break;
                }
            }
            XFont font = new XFont(family, size, style, new XPdfFontOptions(PdfFontEncoding.Unicode));
            graphics.DrawString(text, font, new XSolidBrush(color), bounds, format);
        }

        /// <summary>
        /// Every family is drawn with DejaVu Sans; italics are slanted by PDFsharp.
        /// </summary>
        private class DejaVuFontResolver : IFontResolver
        {
            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
            {
                return new FontResolverInfo(isBold ? "DejaVuSans-Bold" : "DejaVuSans", false, isItalic);
            }

            public byte[] GetFont(string faceName)
            {
                return File.ReadAllBytes(Path.Combine(FontFolder, faceName + ".ttf"));
            }
        }
    }
}
