/*
 * Draws a half-transparent, optionally labelled rectangle over a DevExpress PictureEdit and lets
 * the user move it, or resize it by eight handles, with the mouse. SetPictureBox wires the
 * control's mouse and paint events to this object. MouseDown picks a handle or starts a move,
 * MouseMove applies the pointer delta to _rect, raises Move and clamps the frame, and MouseUp ends
 * the drag. _rect holds zoomed, on-screen coordinates and _originalRect the same box at zoom 1,
 * kept in step through GetResizedRectangle. Property setters redraw by invalidating the control,
 * and Dispose detaches the handlers.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraVerticalGrid;
using System;
using System.Drawing;
using System.Windows.Forms;
using Telmevio.Common;

namespace Telmevio.Imaging
{
  public class ResizeableFrame : IDisposable
  {
    public event EventHandler Click;
    private void OnClick()
    {
      if (Click != null)
        Click(this, EventArgs.Empty);
    }

    public event EventHandler<EventArgs<Rectangle>> Move;
    private void OnMove()
    {
      // Handlers receive the rectangle divided back to zoom 1, not the on-screen _rect. It is
      // raised before TestIfRectInsideArea clamps, so it can still extend past the control.
      if (Move != null)
        Move(this, new EventArgs<Rectangle>(GetResizedRectangle(_rect, _zoomFactor, true)));
    }

    #region Attributes
    /// <summary>
    /// When false, reaching the right or bottom edge of the control during a drag ends the drag by
    /// clearing _isClick. When true, the drag goes on while the frame is squeezed.
    /// </summary>
    public bool _allowDeformingDuringMovement = false;
    private bool _isClick = false;
    /// <summary>
    /// _isClick is true from any mouse-down until mouse-up, but _move only when the press landed
    /// inside _rect, so dragging from outside without a handle moves nothing.
    /// </summary>
    private bool _move = false;

    /// <summary>
    /// Side length in pixels of each handle square; with integer halving, a handle spans from 2
    /// pixels before to 3 after its anchor point.
    /// </summary>
    private int _sizeNodeRect = 5;

    public Rectangle _rect;
    public Rectangle _originalRect;

    private PosSizableRect _nodeSelected = PosSizableRect.None;

    private PictureEdit _pic;
    private int _oldX;
    private int _oldY;
    private PropertyGridControl _propertyGrid;

    private Color _frameColor = Color.DodgerBlue;
    private Color _fillColor = Color.DodgerBlue;
    private Color _nodeColor = Color.DodgerBlue;
    private Color _textColor = Color.Black;
    private int _fontSize = 8;
    private string _text;
    private float _frameThickness = 1f;
    private bool _showNodes;

    /// <summary>
    /// Ratio of on-screen to unzoomed size; with a value of 0 the unzoom division gives infinity
    /// and Convert.ToInt32 throws.
    /// </summary>
    private float _zoomFactor = 1f;
    #endregion

    #region Enum Nodes
    /// <summary>
    /// Handle positions; the drawing and hit-test loops walk these in declared order, and None maps
    /// to an empty rectangle that contains no point.
    /// </summary>
    private enum PosSizableRect
    {
      UpMiddle = 0,
      LeftMiddle,
      LeftBottom,
      LeftUp,
      RightUp,
      RightMiddle,
      RightBottom,
      BottomMiddle,
      None
    }
    #endregion

    #region Constructor
    public ResizeableFrame(Rectangle r)
    {
      _rect = r;
      // The frame starts at zoom 1, so the original and the displayed rectangle are the same box.
      _originalRect = new Rectangle(r.Location, r.Size);
      _isClick = false;
    }
    #endregion

    #region Properties
    [System.ComponentModel.Category("Frame Colors")]
    public Color FrameColor
    {
      get { return _frameColor; }
      set { _frameColor = value;Refresh(); }
    }

    [System.ComponentModel.Category("Frame Colors")]
    public Color FillColor
    {
      get { return _fillColor; }
      set { _fillColor = value; Refresh(); }
    }

    [System.ComponentModel.Category("Frame Colors")]
    public Color NodeColor
    {
      get { return _nodeColor; }
      set { _nodeColor = value; Refresh(); }
    }

    [System.ComponentModel.Category("Text")]
    public Color TextColor
    {
      get { return _textColor; }
      set { _textColor = value; Refresh(); }
    }

    [System.ComponentModel.Category("Text")]
    public int FontSize
    {
      get { return _fontSize; }
      set { _fontSize = value; Refresh(); }
    }

    [System.ComponentModel.Category("Text")]
    public string Text
    {
      get { return _text; }
      set { _text = value; Refresh(); }
    }

    [System.ComponentModel.Category("Layout")]
    public Point Location
    {
      get { return _rect.Location; }
      set
      {
        // Takes zoomed coordinates; _originalRect follows, so a later zoom keeps the edit.
        _rect.Location = value; _originalRect = GetResizedRectangle(_rect, _zoomFactor, true); Refresh();
      }
    }

    [System.ComponentModel.Category("Layout")]
    public Size Size
    {
      get { return _rect.Size; }
      set
      {
        _rect.Size = value; _originalRect = GetResizedRectangle(_rect, _zoomFactor, true); Refresh();
      }
    }
    [System.ComponentModel.Category("Layout")]
    public Rectangle Rectangle
    {
      get { return _rect; }
      // Unlike the getter, which returns the zoomed _rect, the setter takes zoom-1 coordinates and
      // derives the displayed box: at zoom 2, setting (10,20,30,40) makes the getter return
      // (20,40,60,80).
      set
      {
        _originalRect = value;
        _rect = GetResizedRectangle(_originalRect, _zoomFactor);
        Refresh();
      }
    }

    public Rectangle UnzoomedRectangle
    {
      get { return GetResizedRectangle(_rect, _zoomFactor, true); }
    }

    [System.ComponentModel.Category("Layout")]
    public float FrameThickness
    {
      get { return _frameThickness; }
      set { _frameThickness = value; Refresh(); }
    }

    [System.ComponentModel.Category("Behaviour")]
    public bool ShowNodes
    {
      get { return _showNodes; }
      set { _showNodes = value; Refresh(); }
    }

    public float ZoomFactor
    {
      get { return _zoomFactor; }
      set
      {
        // Rebuilding _rect from _originalRect on each change, instead of scaling _rect again,
        // keeps rounding from piling up across zoom steps.
        if (_zoomFactor != value)
        {
          _zoomFactor = value;
          _rect = GetResizedRectangle(_originalRect, value);
          Refresh();
        }
      }
    }
    #endregion

    public void Refresh()
    {
      // Nothing is redrawn until SetPictureBox has supplied a control; invalidating makes the
      // control raise Paint, which calls Draw.
      if (_pic != null)
        _pic.Invalidate();
    }

    public void Draw(Graphics g)
    {
      // Alpha 128 draws the fill at half opacity so the picture stays visible beneath it.
      using (Brush b = new SolidBrush(Color.FromArgb(128, _fillColor)))
      {
        g.FillRectangle(b, _rect);
      }
      using (Pen p = new Pen(_frameColor, FrameThickness))
      {
        g.DrawRectangle(p, _rect);
      }
      // Clipping to the frame keeps long text inside it; the clip is reset before the handles,
      // which straddle the border.
      g.SetClip(_rect);
      if (!String.IsNullOrEmpty(Text))
      {
        using (Font f = new Font("Arial", _fontSize))
        using (Brush b = new SolidBrush(_textColor))
        {
          g.DrawString(Text, f, b, _rect.X + 5, _rect.Y + 5);
        }
      }
      g.ResetClip();

      if (_showNodes)
      {
        foreach (PosSizableRect p in Enum.GetValues(typeof(PosSizableRect)))
        {
          using (Brush b = new SolidBrush(Color.FromArgb(255, Color.White)))
          {
            g.FillRectangle(b, GetRect(p));
          }
          using (Pen pen = new Pen(_nodeColor))
          {
            g.DrawRectangle(pen, GetRect(p));
          }
        }
      }
    }

    public void SetPictureBox(PictureEdit c)
    {
      _pic = c;
      _pic.MouseDown += new MouseEventHandler(ContainerControl_MouseDown);
      _pic.MouseUp += new MouseEventHandler(ContainerControl_MouseUp);
      _pic.MouseClick += new MouseEventHandler(ContainerControl_MouseClick);
      _pic.MouseMove += new MouseEventHandler(ContainerControl_MouseMove);
      _pic.Paint += new PaintEventHandler(ContainerControl_Paint);
    }

    public void SetPropertyGrid(PropertyGridControl pg)
    {
      _propertyGrid = pg;
    }

    private void ContainerControl_Paint(object sender, PaintEventArgs e)
    {
      // Errors while painting are written to the console and swallowed, so the control's own
      // painting goes on.
      try
      {
        Draw(e.Graphics);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex.Message);
      }
    }

    private void ContainerControl_MouseDown(object sender, MouseEventArgs e)
    {
      _isClick = true;
      _nodeSelected = PosSizableRect.None;
      // Handles are hit-tested only when shown. A press on a handle just outside _rect still
      // resizes, because _isClick is set wherever the press lands.
      if(_showNodes)
        _nodeSelected = GetNodeSelectable(e.Location);

      if (_rect.Contains(new Point(e.X, e.Y)))
      {
        if (_propertyGrid != null)
        {
          _propertyGrid.SelectedObject = this;
          _propertyGrid.Refresh();
        }
        _move = true;
      }
      _oldX = e.X;
      _oldY = e.Y;
    }

    private void ContainerControl_MouseUp(object sender, MouseEventArgs e)
    {
      _isClick = false;
      _move = false;
    }

    private void ContainerControl_MouseMove(object sender, MouseEventArgs e)
    {
      if(_showNodes)
        ChangeCursor(e.Location);
      if (_isClick)
      {
        Rectangle previousRect = _rect;
        // Left and top handles move the edge by the pointer delta and shrink the size by the same
        // amount, so the opposite edge stays put: X 10 and width 50 dragged 5 right give X 15 and
        // width 45, with the right edge still at 60.
        switch (_nodeSelected)
        {
          case PosSizableRect.LeftUp:
            _rect.X += e.X - _oldX;
            _rect.Width -= (e.X - _oldX);
            _rect.Y += e.Y - _oldY;
            _rect.Height -= (e.Y - _oldY);
            break;
          case PosSizableRect.LeftMiddle:
            _rect.X += e.X - _oldX;
            _rect.Width -= (e.X - _oldX);
            break;
          case PosSizableRect.LeftBottom:
            _rect.Width -= e.X - _oldX;
            _rect.X += e.X - _oldX;
            _rect.Height += e.Y - _oldY;
            break;
          case PosSizableRect.BottomMiddle:
            _rect.Height += e.Y - _oldY;
            break;
          case PosSizableRect.RightUp:
            _rect.Width += e.X - _oldX;
            _rect.Y += e.Y - _oldY;
            _rect.Height -= (e.Y - _oldY);
            break;
          case PosSizableRect.RightBottom:
            _rect.Width += e.X - _oldX;
            _rect.Height += e.Y - _oldY;
            break;
          case PosSizableRect.RightMiddle:
            _rect.Width += e.X - _oldX;
            break;
          case PosSizableRect.UpMiddle:
            _rect.Y += e.Y - _oldY;
            _rect.Height -= e.Y - _oldY;
            break;
          default:
            if (_move)
            {
              _rect.X = _rect.X + e.X - _oldX;
              _rect.Y = _rect.Y + e.Y - _oldY;
            }
            break;
        }
        _oldX = e.X;
        _oldY = e.Y;

        // A step that would leave either side under 5 pixels is undone as a whole, so the frame
        // stops shrinking instead of flipping or vanishing.
        if (_rect.Width < 5 || _rect.Height < 5)
        {
          _rect = previousRect;
        }

        OnMove();
        // Clamping before Refresh means the redraw shows the clamped frame.
        TestIfRectInsideArea();
        Refresh();
      }
    }

    private void ContainerControl_MouseClick(object sender, MouseEventArgs e)
    {
      if (_rect.Contains(new Point(e.X, e.Y)))
      {
        OnClick();
      }
    }

    /// <summary>
    /// Re-dimensionne le rectangle si il est sorti du controle
    /// </summary>
    private void TestIfRectInsideArea()
    {
      // Negative offsets are moved to the edge without changing size, and non-positive sizes
      // become 1.
      if (_rect.X < 0)
        _rect.X = 0;

      if (_rect.Y < 0)
        _rect.Y = 0;

      if (_rect.Width <= 0)
        _rect.Width = 1;
      if (_rect.Height <= 0)
        _rect.Height = 1;

      // Overflow past the right edge shrinks the width so the frame ends one pixel inside: control
      // width 200, X 180 and width 30 give width 19.
      if (_rect.X + _rect.Width > _pic.Width)
      {
        _rect.Width = _pic.Width - _rect.X - 1;
        if (!_allowDeformingDuringMovement)
        {
          _isClick = false;
        }
      }
      if (_rect.Y + _rect.Height > _pic.Height)
      {
        _rect.Height = _pic.Height - _rect.Y - 1;
        if (!_allowDeformingDuringMovement)
        {
          _isClick = false;
        }
      }
      // The zoom-1 copy is refreshed here, so each drag step is kept when the zoom later changes.
      _originalRect = GetResizedRectangle(_rect, _zoomFactor, true);
    }

    #region Nodes
    private Rectangle CreateRectSizableNode(int x, int y)
    {
      // For the corner (100, 50) this gives the square (98, 48, 5, 5).
      return new Rectangle(x - _sizeNodeRect / 2, y - _sizeNodeRect / 2, _sizeNodeRect, _sizeNodeRect);
    }

    private Rectangle GetRect(PosSizableRect p)
    {
      switch (p)
      {
        case PosSizableRect.LeftUp:
          return CreateRectSizableNode(_rect.X, _rect.Y);
        case PosSizableRect.LeftMiddle:
          return CreateRectSizableNode(_rect.X, _rect.Y + (_rect.Height / 2));
        case PosSizableRect.LeftBottom:
          return CreateRectSizableNode(_rect.X, _rect.Y + _rect.Height);
        case PosSizableRect.BottomMiddle:
          return CreateRectSizableNode(_rect.X + (_rect.Width / 2), _rect.Y + _rect.Height);
        case PosSizableRect.RightUp:
          return CreateRectSizableNode(_rect.X + _rect.Width, _rect.Y);
        case PosSizableRect.RightBottom:
          return CreateRectSizableNode(_rect.X + _rect.Width, _rect.Y + _rect.Height);
        case PosSizableRect.RightMiddle:
          return CreateRectSizableNode(_rect.X + _rect.Width, _rect.Y + _rect.Height / 2);
        case PosSizableRect.UpMiddle:
          return CreateRectSizableNode(_rect.X + (_rect.Width / 2), _rect.Y);

        default:
          return new Rectangle();
      }
    }
    #endregion

    #region Zooming

    /// <summary>
    /// With grow false the rectangle is multiplied by zoomFactor (zoom 1 to screen); with grow true
    /// it is divided by it (screen to zoom 1). Each coordinate is rounded on its own, with halves
    /// going to even, so a round trip can shift by a pixel.
    /// </summary>
    public static Rectangle GetResizedRectangle(Rectangle r, float zoomFactor, bool grow = false)
    {
      float realZoomFactor = zoomFactor;
      if (grow)
        realZoomFactor = 1 / zoomFactor;
      return new Rectangle(Convert.ToInt32(r.X * realZoomFactor), Convert.ToInt32(r.Y * realZoomFactor), Convert.ToInt32(r.Width * realZoomFactor), Convert.ToInt32(r.Height * realZoomFactor));
    }
    #endregion

    private PosSizableRect GetNodeSelectable(Point p)
    {
      // The first handle containing the point wins, so where handles overlap on a small frame, the
      // earlier enum value takes the press.
      foreach (PosSizableRect pos in Enum.GetValues(typeof(PosSizableRect)))
        if (GetRect(pos).Contains(p))
        {
          return pos;
        }
      return PosSizableRect.None;
    }

    private void ChangeCursor(Point p)
    {
      // Called on every mouse move while handles are shown, so the cursor tracks the handle under
      // the pointer even when not dragging.
      _pic.Cursor = GetCursor(GetNodeSelectable(p));
    }

    private Cursor GetCursor(PosSizableRect p)
    {
      switch (p)
      {
        case PosSizableRect.LeftUp:
          return Cursors.SizeNWSE;
        case PosSizableRect.LeftMiddle:
          return Cursors.SizeWE;
        case PosSizableRect.LeftBottom:
          return Cursors.SizeNESW;
        case PosSizableRect.BottomMiddle:
          return Cursors.SizeNS;
        case PosSizableRect.RightUp:
          return Cursors.SizeNESW;
        case PosSizableRect.RightBottom:
          return Cursors.SizeNWSE;
        case PosSizableRect.RightMiddle:
          return Cursors.SizeWE;
        case PosSizableRect.UpMiddle:
          return Cursors.SizeNS;

        default:
          return Cursors.Default;
      }
    }

    /// <summary>
    /// Detaches the five handlers so the control no longer holds this frame through its events; the
    /// control and the grid themselves are not disposed.
    /// </summary>
    public void Dispose()
    {
      if (_pic != null)
      {
        _pic.MouseDown -= ContainerControl_MouseDown;
        _pic.MouseUp -= ContainerControl_MouseUp;
        _pic.MouseMove -= ContainerControl_MouseMove;
        _pic.Paint -= ContainerControl_Paint;
        _pic.MouseClick -= ContainerControl_MouseClick;
      }
      _pic = null;
      _propertyGrid = null;
    }
  }
}
