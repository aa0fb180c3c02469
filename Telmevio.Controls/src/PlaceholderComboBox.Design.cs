/*
 * Holds the designer's component container and the popup size that the editor keeps when it
 * rebuilds its popup.
 */
using System.Drawing;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.Utils.Menu;

using DevExpress.XtraBars;

namespace Telmevio.Controls
{
    partial class PlaceholderComboBox
    {
        #region Component Designer generated code

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// A width of 0 means the width is not set yet, and the height starts at 200.
        /// </summary>
        private Size _popupSize = new Size(0, 200);
        #endregion

    }
}
