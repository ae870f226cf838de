/*
 * A flat WinForms button that picks its image, background image and text colour from a small state
 * machine. Mouse handlers move ControlState between Normal, Hover and Pressed, then call Refresh,
 * which asks GetImage, GetBackgroundImage and GetForeColor for the values matching that state and
 * the Disabled/Enabled flags. Disabled is a soft switch kept apart from Enabled: it swallows
 * clicks, mouse moves and state changes while the control keeps its handle and tooltip. Setting
 * Enabled drives Disabled too. Flat colours and the disabled state are stored early and pushed to
 * the native button once its handle exists.
 */
#region

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Zenvitor.Infrastructure;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.SystemEx;
using Zenvitor.Infrastructure.Utility;

#endregion

namespace Zenvitor.AudioRecorder.Free.Controls.Common
{
    internal class ImageButton : Button
    {
        /// <summary>
        /// Every ImageButton shares the one ToolTip from Singleton&lt;ToolTip&gt;; ShowAlways is
        /// set again on each access, so tips show even when the owning form is not active.
        /// </summary>
        private static ToolTip ToolTip
        {
            get
            {
                Singleton<ToolTip>.Instance.ShowAlways = true;
                return Singleton<ToolTip>.Instance;
            }
        }

        /// <summary>
        /// The disabled-image fields are backed so their setters can record whether a caller
        /// supplied an image, which OnEnabledChanged checks before replacing Image or
        /// BackgroundImage.
        /// </summary>
        private Image _backgroundDisableImage;
        private volatile bool _disabled;
        private volatile bool _customDisableImage;
        private volatile bool _customBackgroundDisableImage;
        private Image _disableImage;
        private Color _flatCheckedBackColor;
        private Color _flatMouseDownBackColor;
        private Color _flatMouseOverBackColor;
        /// <summary>
        /// Guards Refresh against recomputing while a recompute is already running; it is protected
        /// so derived buttons can test it.
        /// </summary>
        protected volatile bool Refreshing;
        private string _tooltipText = "";

        public ImageButton()
        {
            AcceptReturn = AcceptSpace = true;
            // These run before a handle exists, so the setters only store the colours;
            // OnHandleCreated copies them to FlatAppearance later.
            FlatCheckedBackColor = Color.Transparent;
            FlatMouseDownBackColor = Color.Transparent;
            FlatMouseOverBackColor = Color.Transparent;

            // ReSharper disable once DoNotCallOverridableMethodsInConstructor
            InitializeComponent();

            // ReSharper disable once DoNotCallOverridableMethodsInConstructor
            Font = GlobalFonts.Font12;

            // 开启视觉缓冲区
            DoubleBuffered = ResizeRedraw = true;

            // ARGB 0 has zero alpha, so the built-in flat border is invisible and only the sides
            // drawn in OnPaint show.
            FlatAppearance.BorderColor = Color.FromArgb(0);

            // 重要，能透明
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            SetStyle(ControlStyles.Opaque, false);
        }

        public string TooltipText
        {
            get { return _tooltipText; }
            set
            {
                // SetToolTip runs only on a real change; because the field starts as "", assigning
                // "" before any text never registers the button with the tooltip.
                if (_tooltipText != value)
                {
                    _tooltipText = value;
                    ToolTip.SetToolTip(this, _tooltipText);
                }
            }
        }

        public Color NormalForeColor { get; set; }

        public Color DownForeColor { get; set; }

        public Color HoverForeColor { get; set; }

        public Color DisableForeColor { get; set; }

        public Image NormalImage { get; set; }

        public Image DownImage { get; set; }

        public Image HoverImage { get; set; }

        public Image DisableImage
        {
            get { return _disableImage; }
            set
            {
                _disableImage = value;
                // A null assignment clears the flag, so OnEnabledChanged goes back to building a
                // faded image from GetImage.
                _customDisableImage = DisableImage != null;
            }
        }

        public Image BackgroundNormalImage { get; set; }

        public Image BackgroundDownImage { get; set; }

        public Image BackgroundHoverImage { get; set; }

        public Image BackgroundDisableImage
        {
            get { return _backgroundDisableImage; }
            set
            {
                _backgroundDisableImage = value;
                _customBackgroundDisableImage = BackgroundDisableImage != null;
            }
        }

        /// <summary>
        /// Only the mouse handlers change this, so it reflects pointer interaction and not the
        /// disabled state.
        /// </summary>
        public ControlState ControlState { get; private set; }

        public AnchorStyles BorderSides { get; set; }

        public Color BorderColor { get; set; }

        public Color FlatCheckedBackColor
        {
            get { return _flatCheckedBackColor; }
            set
            {
                _flatCheckedBackColor = value;
                // Before the handle exists the value is only stored; OnHandleCreated applies it.
                if (IsHandleCreated)
                {
                    FlatAppearance.CheckedBackColor = FlatCheckedBackColor;
                }
            }
        }

        public Color FlatMouseDownBackColor
        {
            get { return _flatMouseDownBackColor; }
            set
            {
                _flatMouseDownBackColor = value;
                if (IsHandleCreated)
                {
                    FlatAppearance.MouseDownBackColor = FlatMouseDownBackColor;
                }
            }
        }

        public Color FlatMouseOverBackColor
        {
            get { return _flatMouseOverBackColor; }
            set
            {
                _flatMouseOverBackColor = value;
                if (IsHandleCreated)
                {
                    FlatAppearance.MouseOverBackColor = FlatMouseOverBackColor;
                }
            }
        }

        [SettingsBindable(true)]
        [Bindable(true)]
        [DefaultValue(false)]
        [Category(nameof(Appearance))]
        [RefreshProperties(RefreshProperties.All)]
        public bool Disabled
        {
            get { return _disabled; }
            set
            {
                // Computed before the field changes so DisabledChanged fires only on a real
                // transition, never for the re-assignment in OnHandleCreated.
                var raiseEvent = !_disabled.Equals(value);

                if (IsHandleCreated && !Disposing && !IsDisposed)
                {
                    if (value)
                    {
                        // The synthetic mouse-up and leave run while _disabled still holds the old
                        // value, because both handlers do nothing once Disabled is true; this
                        // drops a Pressed or Hover state that would otherwise stick while
                        // disabled.
                        var point = MousePosition;
                        OnMouseUp(new MouseEventArgs(MouseButtons, 1, point.X, point.Y, 0));
                        OnMouseLeave(new MouseEventArgs(MouseButtons, 1, point.X, point.Y, 0));
                    }
                }

                _disabled = value;

                if (IsHandleCreated && !Disposing && !IsDisposed)
                {
                    // Refresh re-picks images and colours for the new flag; without a handle this
                    // is deferred to OnHandleCreated.
                    Refresh();
                }

                if (raiseEvent)
                {
                    OnDisabledChanged();
                }
            }
        }

        [DefaultValue(true)]
        public bool AcceptReturn { get; set; }

        [DefaultValue(true)]
        public bool AcceptSpace { get; set; }

        protected override bool ShowFocusCues
        {
            get { return false; }
        }

        protected override Cursor DefaultCursor
        {
            get { return Cursors.Hand; }
        }

        public event EventHandler DisabledChanged;

        protected virtual void OnDisabledChanged()
        {
            var handler = DisabledChanged;
            handler?.Invoke(this, EventArgs.Empty);
        }

        private void InitializeComponent()
        {
            SuspendLayout();

            AutoEllipsis = true;
            BackColor = Color.Transparent;
            BackgroundImageLayout = ImageLayout.Center;
            FlatAppearance.BorderSize = 0;
            FlatStyle = FlatStyle.Flat;
            Margin = new Padding(0);
            TextAlign = ContentAlignment.MiddleRight;
            TextImageRelation = TextImageRelation.ImageBeforeText;
            UseVisualStyleBackColor = false;

            ResumeLayout(false);
        }

        protected virtual Color GetForeColor()
        {
            Color ret;
            // Worked case: enabled, Pressed, DownForeColor empty, HoverForeColor red gives red; if
            // HoverForeColor is empty too, the final check falls back to NormalForeColor.
            ret = Disabled || !Enabled
                ? DisableForeColor
                : ControlState == ControlState.Pressed
                    ? !DownForeColor.IsEmpty ? DownForeColor : HoverForeColor
                    : ControlState == ControlState.Hover ? HoverForeColor : NormalForeColor;

            return ret.IsEmpty ? NormalForeColor : ret;
        }

        protected virtual Image GetImage()
        {
            Image ret;
            // Pressed prefers DownImage, then HoverImage; when disabled with no DisableImage, the
            // null falls through to NormalImage below.
            ret =
                !Disabled && Enabled
                        ? ControlState == ControlState.Pressed
                            ? DownImage ?? HoverImage
                            : ControlState == ControlState.Hover ? HoverImage : NormalImage
                        : DisableImage;

            return ret ?? NormalImage;
        }

        protected virtual Image GetBackgroundImage()
        {
            Image ret;
            // Same choice as GetImage over the Background* set, with BackgroundNormalImage as the
            // last fallback.
            ret =
                !Disabled && Enabled
                        ? ControlState == ControlState.Pressed
                            ? BackgroundDownImage ?? BackgroundHoverImage
                            : ControlState == ControlState.Hover ? BackgroundHoverImage : BackgroundNormalImage
                        : BackgroundDisableImage;

            return ret ?? BackgroundNormalImage;
        }

        public override void ResetCursor()
        {
            // Resetting returns to the hand cursor from DefaultCursor instead of the base default.
            Cursor = DefaultCursor;
        }

        protected override void WndProc(ref Message m)
        {
            // The base handler runs first, so while Disabled the override below replaces whatever
            // result it set for message 0x0084; design mode is excluded so the designer can still
            // select the control.
            base.WndProc(ref m);

            if (Disabled && !DesignMode)
            {
                switch (m.Msg)
                {
                    case 0x0084:
                        m.Result = (IntPtr)(-1);
                        break;
                }
            }
        }

        // 处理快捷键
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // && binds tighter than ||, so each key is tested against its own flag; returning true
            // marks the key handled and the base button never sees it.
            if (!AcceptReturn && keyData == Keys.Return || !AcceptSpace && keyData == Keys.Space)
            {
                return true;
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

        protected override void OnClick(EventArgs e)
        {
            // Clicks are dropped here while Disabled; derived classes that must bypass this can
            // call ButtonBaseOnClick.
            if (!Disabled)
            {
                base.OnClick(e);
            }
        }

        protected override void OnMouseMove(MouseEventArgs mevent)
        {
            if (!Disabled)
            {
                base.OnMouseMove(mevent);
            }
        }

        public override void Refresh()
        {
            // A nested Refresh during the recompute skips the recompute but still repaints through
            // base.Refresh.
            if (!Refreshing)
            {
                Refreshing = true;
                BackgroundImage = GetBackgroundImage();
                Image = GetImage();
                ForeColor = GetForeColor();
                Refreshing = false;
            }

            base.Refresh();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Catches up the colours stored before the handle existed, since their setters skip
            // FlatAppearance until then.
            FlatAppearance.CheckedBackColor = FlatCheckedBackColor;
            FlatAppearance.MouseDownBackColor = FlatMouseDownBackColor;
            FlatAppearance.MouseOverBackColor = FlatMouseOverBackColor;
            // Re-running the setter with a handle now present performs the deferred refresh and
            // mouse reset; no event fires because the value is unchanged.
            Disabled = Disabled;
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);

            // Keeps Disabled in step when Enabled changes through the base control rather than
            // through this class's Enabled property.
            Disabled = !Enabled;

            if (Disabled || !Enabled)
            {
                // A caller-supplied disabled background is already chosen by GetBackgroundImage,
                // so only the fallback image gets the AlphaImage(127f) treatment.
                if (!_customBackgroundDisableImage)
                {
                    // With neither a disabled nor a normal background image, both stay null.
                    BackgroundImage = GetBackgroundImage().AlphaImage(127f);
                }

                if (!_customDisableImage)
                {
                    // Same null rule as the background: with no DisableImage and no NormalImage,
                    // Image stays null.
                    Image = GetImage().AlphaImage(127f);
                }
            }
            else
            {
                // On re-enable the plain images are restored, replacing the faded ones set when
                // the control was disabled.
                if (!_customBackgroundDisableImage)
                {
                    BackgroundImage = GetBackgroundImage();
                }

                if (!_customDisableImage)
                {
                    Image = GetImage();
                }
            }
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            if (!Disabled)
            {
                base.OnMouseEnter(e);
                // Entering sets Hover even if a button is held; OnMouseDown then moves it to
                // Pressed.
                ControlState = ControlState.Hover;
                if (IsHandleCreated && !Disposing && !IsDisposed)
                {
                    Refresh();
                }
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            if (!Disabled)
            {
                base.OnMouseLeave(e);
                // Leaving always returns to Normal, including during a press, so a drag-out shows
                // the normal look.
                ControlState = ControlState.Normal;
                if (IsHandleCreated && !Disposing && !IsDisposed)
                {
                    Refresh();
                }
            }
        }

        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            if (!Disabled)
            {
                base.OnMouseDown(mevent);
                ControlState = ControlState.Pressed;
                if (IsHandleCreated && !Disposing && !IsDisposed)
                {
                    Refresh();
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            if (!Disabled)
            {
                base.OnMouseUp(mevent);

                if (IsHandleCreated && !Disposing && !IsDisposed)
                {
                    // After release the state depends on where the pointer ended: inside the
                    // client area gives Hover, outside gives Normal.
                    ControlState = (ClientRectangle.Contains(PointToClient(MousePosition))
                        ? ControlState.Hover
                        : ControlState.Normal);

                    Refresh();
                }
                else
                {
                    // Without a live handle PointToClient is not called and the state just resets
                    // to Normal.
                    ControlState = ControlState.Normal;
                }
            }
        }

        protected override void OnPaint(PaintEventArgs pevent)
        {
            base.OnPaint(pevent);

            var rect = ClientRectangle;
            // Inner rectangle shrunk by Padding; with a 40x20 client and padding 2 on each side it
            // becomes 36x16 at (2,2). Only the design-time outline uses it.
            var clientRect = Rectangle.FromLTRB(rect.Left + Padding.Left,
                rect.Top + Padding.Top,
                rect.Right - Padding.Right,
                rect.Bottom - Padding.Bottom);

            var g = pevent.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;

            if (DesignMode)
            {
                // The pen width is 1 passed through DpiEx.GetScaledValue on the X axis, so line
                // thickness follows the display scale.
                using (var pen = new Pen(Color.Blue, DpiEx.GetScaledValue(1f, DpiEx.ScaleXY.X)))
                {
                    g.DrawRectangle(pen,
                        new Rectangle(clientRect.Left, clientRect.Top, clientRect.Width - 1, clientRect.Height - 1));

                    // In the designer a diagonal cross marks a disabled button, since the runtime
                    // faded images may not be visible there.
                    if (Disabled || !Enabled)
                    {
                        g.DrawLine(pen, new Point(clientRect.Left, clientRect.Top),
                            new Point(clientRect.Right - 1, clientRect.Bottom - 1));
                        g.DrawLine(pen,
                            new Point(clientRect.Left, clientRect.Bottom - 1),
                            new Point(clientRect.Right - 1, clientRect.Top));
                    }
                }
            }
            else
            {
                // Borders use the full client rectangle, not the padded one; the -1 offsets keep
                // right and bottom lines inside the drawable area.
                if (BorderSides != AnchorStyles.None)
                {
                    if (!BorderColor.IsEmpty)
                    {
                        using (var pen = new Pen(BorderColor, DpiEx.GetScaledValue(1f, DpiEx.ScaleXY.X)))
                        {
                            // Each side is a separate AnchorStyles flag, so any combination, such
                            // as Top | Bottom, draws just those lines.
                            if ((BorderSides & AnchorStyles.Left) == AnchorStyles.Left)
                            {
                                g.DrawLine(pen,
                                    new Point(rect.Left, rect.Top),
                                    new Point(rect.Left, rect.Bottom - 1));
                            }

                            if ((BorderSides & AnchorStyles.Right) == AnchorStyles.Right)
                            {
                                g.DrawLine(pen, new Point(rect.Right - 1, rect.Top),
                                    new Point(rect.Right - 1, rect.Bottom - 1));
                            }

                            if ((BorderSides & AnchorStyles.Top) == AnchorStyles.Top)
                            {
                                g.DrawLine(pen, new Point(rect.Left, rect.Top),
                                    new Point(rect.Right - 1, rect.Top));
                            }

                            if ((BorderSides & AnchorStyles.Bottom) == AnchorStyles.Bottom)
                            {
                                g.DrawLine(pen,
                                    new Point(rect.Left, rect.Bottom - 1),
                                    new Point(rect.Right - 1, rect.Bottom - 1));
                            }
                        }
                    }
                }
            }
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            // A font change re-runs the size-changed path so size-dependent layout sees the new
            // text metrics.
            OnSizeChanged(EventArgs.Empty);
        }

        // Button

        protected void ButtonBaseOnClick(EventArgs e)
        {
            // Calls Button's handler directly, skipping this class's Disabled filter for derived
            // classes that need it.
            base.OnClick(e);
        }

        protected void ButtonBaseOnPaint(PaintEventArgs pevent)
        {
            // Lets derived classes paint only the stock button, without the border and design-time
            // drawing added in OnPaint.
            base.OnPaint(pevent);
        }

        #region Designer
        // ReSharper disable InconsistentNaming
        #pragma warning disable 109

        [SettingsBindable(true)]
        [Bindable(true)]
        [DefaultValue(true)]
        [Category(nameof(Appearance))]
        [RefreshProperties(RefreshProperties.All)]
        public new bool Enabled
        {
            get { return base.Enabled; }
            set
            {
                // Refreshed before the change, so OnEnabledChanged's faded images stay.
                Disabled = !value;
                // Refresh here picks images for the new Disabled value; base.Enabled then raises
                // OnEnabledChanged, which re-sets Disabled without an event.
                Refresh();
                base.Enabled = value;
            }
        }

        [DefaultValue(true)]
        [Browsable(true)]
        [Category("Behavior")]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public new bool AutoEllipsis
        {
            get { return base.AutoEllipsis; }
            set { base.AutoEllipsis = value; }
        }

        /// <summary>
        /// Declared private new so FlatStyle is not public on an ImageButton reference;
        /// InitializeComponent sets it to Flat through this wrapper.
        /// </summary>
        [DefaultValue(FlatStyle.Flat)]
        [Localizable(true)]
        [Category(nameof(Appearance))]
        private new FlatStyle FlatStyle
        {
            get { return base.FlatStyle; }
            set { base.FlatStyle = value; }
        }

        /// <summary>
        /// The DefaultValue attributes in this region match what InitializeComponent sets, so the
        /// designer does not serialize unchanged values.
        /// </summary>
        [DefaultValue(ImageLayout.Center)]
        [Localizable(true)]
        [Category(nameof(Appearance))]
        public override ImageLayout BackgroundImageLayout
        {
            get { return base.BackgroundImageLayout; }
            set { base.BackgroundImageLayout = value; }
        }

        [DefaultValue(ContentAlignment.MiddleRight)]
        [Localizable(true)]
        [Category(nameof(Appearance))]
        public override ContentAlignment TextAlign
        {
            get { return base.TextAlign; }
            set { base.TextAlign = value; }
        }

        [DefaultValue(TextImageRelation.ImageBeforeText)]
        [Localizable(true)]
        [Category(nameof(Appearance))]
        public new TextImageRelation TextImageRelation
        {
            get { return base.TextImageRelation; }
            set { base.TextImageRelation = value; }
        }

        // ReSharper restore InconsistentNaming
        #pragma warning restore 109
        #endregion
    }
}
