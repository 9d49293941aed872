// Plain stand-in for the Aspose.Pdf library (paid, not to be had here): the image devices that the
// callers use. There is no PDF renderer: a device writes a blank white image of the page's size at
// the given resolution, in the device's format.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace Aspose.Pdf.Devices
{
    public class Resolution
    {
        public Resolution(int value)
        {
            Dpi = value;
        }

        internal int Dpi { get; }

        /// <summary>A white bitmap of the page's size, in pixels at this resolution.</summary>
        internal Bitmap BlankPage(Page page)
        {
            int width = Math.Max(1, (int)Math.Round(page.Size.Width * Dpi / 72.0));
            int height = Math.Max(1, (int)Math.Round(page.Size.Height * Dpi / 72.0));
            Bitmap bitmap = new Bitmap(width, height, PixelFormat.Format24bppRgb);
            bitmap.SetResolution(Dpi, Dpi);
            using (Graphics g = Graphics.FromImage(bitmap))
                g.Clear(Color.White);
            return bitmap;
        }
    }

    public class JpegDevice
    {
        private readonly Resolution m_resolution;
        private readonly int m_quality;

        public JpegDevice(Resolution resolution, int quality)
        {
            m_resolution = resolution;
            m_quality = quality;
        }

        public void Process(Page page, Stream output)
        {
            ImageCodecInfo jpeg = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
            using (EncoderParameters parameters = new EncoderParameters(1))
            using (Bitmap bitmap = m_resolution.BlankPage(page))
            {
                parameters.Param[0] = new EncoderParameter(Encoder.Quality, (long)m_quality);
                bitmap.Save(output, jpeg, parameters);
            }
        }
    }

    public class PngDevice
    {
        private readonly Resolution m_resolution;

        public PngDevice(Resolution resolution)
        {
            m_resolution = resolution;
        }

        public void Process(Page page, Stream output)
        {
            using (Bitmap bitmap = m_resolution.BlankPage(page))
                bitmap.Save(output, ImageFormat.Png);
        }
    }
}
