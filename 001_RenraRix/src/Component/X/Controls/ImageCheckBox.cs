/*
 * A button that flips a checked state on each click. While checked, it draws with its own set of
 * fore colors, images and background images, chosen by whether it is disabled, pressed or hovered.
 * If the button is unchecked, or the checked value for that state is missing, the getters fall
 * back first to the normal checked value and then to the base button's value. Setting Checked
 * raises CheckedChanging before the new value is stored and CheckedChanged after the repaint. A
 * change to Enabled copies the chosen images into Image and BackgroundImage, passing them through
 * AlphaImage(127) when disabled, unless a custom disabled checked image is set. In the designer
 * only an outline is painted.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Zenvitor.AudioRecorder.Free.Controls.Common;
using Zenvitor.Infrastructure.Extension;
using Zenvitor.Infrastructure.Utility;

using DpiEx = Zenvitor.Infrastructure.Utility.DpiEx;

namespace RenraRix.Component.X.Controls
{
    [DefaultProperty("Checked"), DefaultEvent("CheckedChanged")]
	internal class ImageCheckBox : ImageButton
	{
        public ImageCheckBox()
		{
			InitializeComponent();
		}

        public Color NormalForeColorChecked { get; set; }
        public Color DownForeColorChecked { get; set; }
        public Color HoverForeColorChecked { get; set; }
        public Color DisableForeColorChecked { get; set; }

        public Image NormalImageChecked { get; set; }
        public Image DownImageChecked { get; set; }
        public Image HoverImageChecked { get; set; }

        private Image _disableImageChecked;
	    private Image _backgroundDisableImageChecked;

	    public Image DisableImageChecked
	    {
	        get { return _disableImageChecked; }
	        set
	        {
	            _disableImageChecked = value;
	            // This flag records whether a caller supplied a disabled checked image. Setting
	            // null clears it, so OnEnabledChanged again overwrites Image with a faded copy.
	            _customDisableImageChecked = DisableImageChecked != null;
	        }
	    }

        public Image BackgroundNormalImageChecked { get; set; }
        public Image BackgroundDownImageChecked { get; set; }
        public Image BackgroundHoverImageChecked { get; set; }

	    public Image BackgroundDisableImageChecked
	    {
	        get { return _backgroundDisableImageChecked; }
	        set
	        {
	            _backgroundDisableImageChecked = value;
	            // Works like the flag for DisableImageChecked, but for BackgroundImage.
	            _customBackgroundDisableImageChecked = BackgroundDisableImageChecked != null;
	        }
	    }

        private volatile bool _checked;
        private volatile bool _customDisableImageChecked;
        private volatile bool _customBackgroundDisableImageChecked;

        [Category("Appearance")]
        [RefreshProperties(RefreshProperties.All)]
        [Bindable(true), SettingsBindable(true)]
        [DefaultValue(false)]
        public virtual bool Checked
        {
            get { return _checked; }
            set
            {
                var changed = false;
                // CheckedChanging fires before the field is written, so its handlers still read
                // the old Checked. Setting the same value raises neither event, but the control
                // still refreshes.
                if (_checked != value)
                    OnCheckedChanging();

                if (_checked != value)
                    changed = true;

                _checked = value;

                // The repaint is skipped before the window handle exists and while the control is
                // being disposed.
                if (IsHandleCreated && !Disposing && !IsDisposed)
                    Refresh();

                if (changed)
                    OnCheckedChanged();
            }
        }

        public event EventHandler CheckedChanging;

        protected virtual void OnCheckedChanging()
        {
            if (CheckedChanging != null)
                CheckedChanging(this, EventArgs.Empty);
        }

        public event EventHandler CheckedChanged;

        protected virtual void OnCheckedChanged()
        {
            if (CheckedChanged != null)
                CheckedChanged(this, EventArgs.Empty);
        }

		/// <summary>
		/// The flat border gets a fully transparent color and zero width, so no border line shows
		/// around the images.
		/// </summary>
		private void InitializeComponent()
		{
			SuspendLayout();

			// ImageCheckBox
            FlatAppearance.BorderColor = Color.FromArgb(0, 0, 0, 0);
            FlatAppearance.BorderSize = 0;

			ResumeLayout(false);
		}

		protected override Color GetForeColor()
		{
			if (!Checked)
				return base.GetForeColor();

			// Disabled or not Enabled takes priority over pressed, and pressed over hover. For
			// example, a checked box that is pressed while disabled uses DisableForeColorChecked.
			var forecolor = Disabled || !Enabled ? DisableForeColorChecked : (ControlState == ControlState.Pressed ? DownForeColorChecked : (ControlState == ControlState.Hover ? HoverForeColorChecked : NormalForeColorChecked));

            // Color.Empty marks an unset color. The fallback is NormalForeColorChecked, then the
            // unchecked color from the base class.
            if (forecolor.IsEmpty)
	        {
	            if (NormalForeColorChecked.IsEmpty)
	                return base.GetForeColor();
                else
                    return NormalForeColorChecked;
	        }
	        else
	            return forecolor;
		}

		protected override Image GetImage()
		{
			if (!Checked)
				return base.GetImage();

			var image = Disabled || !Enabled ? DisableImageChecked : (ControlState == ControlState.Pressed ? DownImageChecked : (ControlState == ControlState.Hover ? HoverImageChecked : NormalImageChecked));

		    // For example, a checked, hovered box with no HoverImageChecked shows
		    // NormalImageChecked. If neither is set, it shows the base unchecked image.
		    if (image == null)
		        image = NormalImageChecked;

		    if (image == null)
		    {
                return base.GetImage();
		    }

		    return image;
		}

		protected override Image GetBackgroundImage()
		{
			if (!Checked)
				return base.GetBackgroundImage();

			var image = Disabled || !Enabled ? BackgroundDisableImageChecked : (ControlState == ControlState.Pressed ? BackgroundDownImageChecked : (ControlState == ControlState.Hover ? BackgroundHoverImageChecked : BackgroundNormalImageChecked));
	        if (image == null)
	            image = BackgroundNormalImageChecked;

            if (image == null)
            {
                return base.GetBackgroundImage();
            }

	        return image;
		}

	    protected override void OnEnabledChanged(EventArgs e)
	    {
	        base.OnEnabledChanged(e);

	        // Disabled is kept equal to !Enabled, so the getters and OnClick see the same state.
	        Disabled = !Enabled;
				if (Disabled || !Enabled)
				{
					if (!_customBackgroundDisableImageChecked)
					{
                        // The image is taken through the getter, so it matches the Checked state
                        // at the moment Enabled changes.
                        BackgroundImage = GetBackgroundImage().AlphaImage(127);
					}
				    if (!_customDisableImageChecked)
				    {
                        Image = GetImage().AlphaImage(127);
				    }
				}
				else
				{
					if (!_customBackgroundDisableImageChecked)
					{
						BackgroundImage = GetBackgroundImage();
					}
				    if (!_customDisableImageChecked)
				    {
				        Image = GetImage();
				    }
				}
        
	    }

        protected override void OnClick(EventArgs e)
        {
            // A click while Disabled neither raises Click nor toggles. Click handlers run before
            // the toggle, so they see the previous Checked value.
            if (!Disabled)
            {
                base.OnClick(e);

                Checked = !Checked;
            }
        }
        
        protected override void OnPaint(PaintEventArgs pevent)
        {
            if (DesignMode)
            {
                var rect = ClientRectangle;
                var padding = Padding;
                // In the designer no images are drawn. The area inside Padding is outlined
                // instead.
                var rectangle = Rectangle.FromLTRB(rect.Left + padding.Left, rect.Top + padding.Top, rect.Right - padding.Right, rect.Bottom - padding.Bottom);

                var g = pevent.Graphics;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

                // The outline is red when checked and green when not. Its width is one unit scaled
                // through DpiEx.GetScaledValue.
                using (var pen = new Pen(Checked ? Color.Red : Color.Green, DpiEx.GetScaledValue(1f, default(DpiEx.ScaleXY))))
                {
                    // Width and height are reduced by one because DrawRectangle also covers the
                    // right and bottom edge pixels. For example, a padded area 20 pixels wide is
                    // drawn from Left to Left+19.
                    g.DrawRectangle(pen, new Rectangle(rectangle.Left, rectangle.Top, rectangle.Width - 1, rectangle.Height - 1));
                    // A disabled box in the designer is also crossed by both diagonals.
                    if (Disabled || !Enabled)
                    {
                        g.DrawLine(pen, new Point(rectangle.Left, rectangle.Top),
                            new Point(rectangle.Right - 1, rectangle.Bottom - 1));
                        g.DrawLine(pen, new Point(rectangle.Left, rectangle.Bottom - 1),
                            new Point(rectangle.Right - 1, rectangle.Top));
                    }
                }
            }
            else
            {
                base.OnPaint(pevent);
            }
        }
    }
}
