using System.Windows.Forms;

namespace Telmevio.Controls.Telmevio.Controls
{
    /// <summary>
    /// Hands mouse clicks on a control (or any control inside it) to a handler, also where the
    /// control raises no click event of its own, like the inner view of a <see cref="PropertyGrid"/>.
    /// Install it with <see cref="Application.AddMessageFilter"/>.
    /// </summary>
    public class PropertyGridMessageFilter : IMessageFilter
    {
        #region private members

        private const int WM_LBUTTONUP = 0x0202;
        private const int WM_RBUTTONUP = 0x0205;
        private const int WM_MBUTTONUP = 0x0208;

        private readonly Control _target;
        private readonly MouseEventHandler _handler;

        #endregion private members

        /// <summary>
        /// Clicks on <paramref name="target"/> go to <paramref name="handler"/>, sender being the
        /// target and the location in its client coordinates.
        /// </summary>
        public PropertyGridMessageFilter(Control target, MouseEventHandler handler)
        {
            _target = target;
            _handler = handler;
        }

        /// <summary>
        /// Raises the handler on a button release over the target; the message still goes on.
        /// </summary>
        public bool PreFilterMessage(ref Message m)
        {
            MouseButtons button;

            switch (m.Msg)
            {
                case WM_LBUTTONUP:
                    button = MouseButtons.Left;
                    break;
                case WM_RBUTTONUP:
                    button = MouseButtons.Right;
                    break;
                case WM_MBUTTONUP:
                    button = MouseButtons.Middle;
                    break;
                default:
                    return false;
            }

            Control control = Control.FromHandle(m.HWnd);

            if (_target == null || control == null || (control != _target && !_target.Contains(control)))
                return false;

            System.Drawing.Point location = _target.PointToClient(Control.MousePosition);
            _handler(_target, new MouseEventArgs(button, 1, location.X, location.Y, 0));

            return false;
        }
    }
}
