// Stand-in for DevExpress.Utils.ImageCollection (DevExpress WinForms, not served): a list of images.
using System.Collections.Generic;
using System.Drawing;

namespace DevExpress.Utils
{
    /// <summary>
    /// Images that controls draw by index.
    /// </summary>
    public class ImageCollection
    {
        /// <summary>
        /// The images, in index order.
        /// </summary>
        public List<Image> Images { get; } = new List<Image>();
    }
}
