using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace ImageTools
{
    /// <summary>
    /// Fits a picture (a device photo) into a fixed frame, keeping its proportions, centred on a
    /// background colour.
    /// </summary>
    public class ImageResize
    {
        /// <param name="bgColor">a colour name, such as "White"</param>
        public Bitmap FixedSize(Image image, int width, int height, string bgColor)
        {
            float scale = Math.Min((float)width / image.Width, (float)height / image.Height);
            int scaledWidth = (int)(image.Width * scale);
            int scaledHeight = (int)(image.Height * scale);

            Bitmap result = new Bitmap(width, height);
            using (Graphics graphics = Graphics.FromImage(result))
            {
                graphics.Clear(Color.FromName(bgColor));
                graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                graphics.DrawImage(image, (width - scaledWidth) / 2, (height - scaledHeight) / 2, scaledWidth, scaledHeight);
            }
            return result;
        }
    }
}
