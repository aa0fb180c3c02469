// Part of the stand-in for the Vintasoft Imaging SDK (not served): how vector pages (PDF) are rasterised.
using System.Drawing.Drawing2D;

namespace Vintasoft.Imaging.Codecs.Decoders
{
    /// <summary>
    /// Resolution and quality at which vector pages are rendered.
    /// </summary>
    public class RenderingSettings
    {
        /// <summary>Creates rendering settings.</summary>
        public RenderingSettings(float horizontalResolution, float verticalResolution, InterpolationMode interpolationMode, SmoothingMode smoothingMode)
        {
            Resolution = new Resolution(horizontalResolution, verticalResolution);
            InterpolationMode = interpolationMode;
            SmoothingMode = smoothingMode;
        }

        /// <summary>Rendering resolution.</summary>
        internal Resolution Resolution { get; }

        /// <summary>Interpolation used when scaling images.</summary>
        internal InterpolationMode InterpolationMode { get; }

        /// <summary>Smoothing of vector graphics.</summary>
        internal SmoothingMode SmoothingMode { get; }
    }
}
