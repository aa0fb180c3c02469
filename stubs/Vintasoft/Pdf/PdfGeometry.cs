// Stand-in for the Vintasoft Imaging SDK (not served): AffineMatrix (Vintasoft.Imaging) and GraphicsUtils /
// PointFAffineTransform (Vintasoft.Imaging.Utils), the page-to-image transforms of PDF text extraction, done with
// System.Drawing.Drawing2D.Matrix.
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace Vintasoft.Imaging
{
    /// <summary>
    /// A 2D affine transform (m11, m12, m21, m22, dx, dy).
    /// </summary>
    public class AffineMatrix
    {
        internal AffineMatrix(Matrix matrix)
        {
            Matrix = matrix;
        }

        internal Matrix Matrix { get; }

        /// <summary>
        /// Replaces this transform by its inverse.
        /// </summary>
        public void Invert()
        {
            Matrix.Invert();
        }
    }
}

namespace Vintasoft.Imaging.Utils
{
    /// <summary>
    /// A transform of points.
    /// </summary>
    public class PointFAffineTransform
    {
        private readonly Matrix _matrix;

        private PointFAffineTransform(Matrix matrix)
        {
            _matrix = matrix;
        }

        /// <summary>
        /// The transform that an affine matrix describes.
        /// </summary>
        public static PointFAffineTransform FromMatrix(AffineMatrix matrix)
        {
            return new PointFAffineTransform(matrix.Matrix.Clone());
        }

        internal PointF[] TransformPoints(PointF[] points)
        {
            _matrix.TransformPoints(points);
            return points;
        }
    }

    /// <summary>
    /// Geometry helpers.
    /// </summary>
    public static class GraphicsUtils
    {
        /// <summary>
        /// Transforms the corners of a rectangle and returns the rectangle that bounds them.
        /// </summary>
        public static RectangleF TransformRect(RectangleF rect, PointFAffineTransform transform)
        {
            var points = transform.TransformPoints(new[]
            {
                new PointF(rect.Left, rect.Top), new PointF(rect.Right, rect.Top),
                new PointF(rect.Left, rect.Bottom), new PointF(rect.Right, rect.Bottom)
            });
            float left = points.Min(p => p.X), top = points.Min(p => p.Y);
            return new RectangleF(left, top, points.Max(p => p.X) - left, points.Max(p => p.Y) - top);
        }
    }
}

namespace Vintasoft.Imaging.Utils.ImageCollections
{
    /// <summary>
    /// Holds the namespace, which Converter.cs imports without calling any type of it.
    /// </summary>
    internal static class NamespaceMarker
    {
    }
}
