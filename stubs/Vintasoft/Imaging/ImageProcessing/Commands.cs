// Part of the stand-in for the Vintasoft Imaging SDK (not served): image analysis and document clean-up commands.
// Blank detection counts dark pixels; deskew and despeckle are done by imagemagick; text orientation is found by
// tesseract's orientation detection (osd).
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using Vintasoft.Imaging.Codecs.Encoders;

namespace Vintasoft.Imaging.ImageProcessing.Info
{
    /// <summary>
    /// Decides whether an image is blank: its share of dark pixels (the noise level) is at most a maximum.
    /// </summary>
    public class IsImageBlankCommand
    {
        /// <summary>Highest share of dark pixels (0..1) that still counts as blank.</summary>
        public float MaxNoiseLevel { get; set; }

        /// <summary>True when the last image was blank.</summary>
        public bool Result { get; private set; }

        /// <summary>Share of dark pixels (0..1) of the last image.</summary>
        public float NoiseLevel { get; private set; }

        /// <summary>
        /// Measures the image.
        /// </summary>
        public void ExecuteInPlace(VintasoftImage image)
        {
            var pixels = EncoderBase.GetPixels(image);
            var dark = 0;
            foreach (var p in pixels)
            {
                if (EncoderBase.Luminance(p) < 128)
                    dark++;
            }
            NoiseLevel = pixels.Length == 0 ? 0 : dark / (float)pixels.Length;
            Result = NoiseLevel <= MaxNoiseLevel;
        }
    }
}

namespace Vintasoft.Imaging.ImageProcessing.Document
{
    /// <summary>
    /// Straightens a skewed document image (imagemagick -deskew).
    /// </summary>
    public class DeskewCommand
    {
        /// <summary>Deskews the image.</summary>
        public void ExecuteInPlace(VintasoftImage image)
        {
            ExternalTool.ConvertInPlace(image, "-background white -deskew 40% +repage");
        }
    }

    /// <summary>
    /// Removes small dots from a document image (imagemagick -despeckle).
    /// </summary>
    public class DespeckleCommand
    {
        /// <summary>Despeckles the image.</summary>
        public void ExecuteInPlace(VintasoftImage image)
        {
            ExternalTool.ConvertInPlace(image, "-despeckle");
        }
    }

    /// <summary>
    /// Turns a document image by 90, 180 or 270 degrees so that its text is upright (tesseract osd).
    /// </summary>
    public class AutoTextOrientationCommand
    {
        /// <summary>Rotates the image upright; an image whose orientation is not found stays as it is.</summary>
        public void ExecuteInPlace(VintasoftImage image)
        {
            var file = ExternalTool.WritePng(image.Bitmap, image.Resolution);
            string osd;
            try
            {
                osd = ExternalTool.Run("tesseract", string.Format(CultureInfo.InvariantCulture,
                    "\"{0}\" stdout --psm 0 --dpi {1}", file, (int)image.Resolution.Horizontal));
            }
            catch (InvalidOperationException)
            {
                return;
            }
            finally
            {
                File.Delete(file);
            }
            var match = Regex.Match(osd, @"Rotate:\s*(\d+)");
            if (!match.Success)
                return;
            RotateFlipType turn;
            switch (int.Parse(match.Groups[1].Value, CultureInfo.InvariantCulture))
            {
                case 90: turn = RotateFlipType.Rotate90FlipNone; break;
                case 180: turn = RotateFlipType.Rotate180FlipNone; break;
                case 270: turn = RotateFlipType.Rotate270FlipNone; break;
                default: return;
            }
            var bitmap = new Bitmap(image.Bitmap);
            bitmap.RotateFlip(turn);
            image.SetBitmap(bitmap);
        }
    }
}
