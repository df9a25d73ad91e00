using System;
using System.Drawing;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace BriviNix.ElementsEx
{
    /// <summary>
    /// Holds up to four images (active, inactive, inactive with mouse over, active with mouse
    /// away), each with its transparency settings, and attaches to one control to shape it, paint
    /// it and swap images on focus and hover.
    /// </summary>
    [Serializable]
    public class SkinInfo : System.ICloneable, System.IDisposable {
        public SkinInfo() : this(false){
			// default to designtime false
		}
        /// <summary>
        /// Each handler is built once and kept, so Register and Deregister attach and detach the
        /// same delegates.
        /// </summary>
        public SkinInfo(bool designing) {
            designMode = designing;
            ControlPaintHandler = new System.Windows.Forms.PaintEventHandler(ControlPaintEvent);
            ControlMouseDownHandler = new System.Windows.Forms.MouseEventHandler(ControlMouseDownEvent);
            ControlMouseMoveHandler = new System.Windows.Forms.MouseEventHandler(ControlMouseMoveEvent);
            ControlMouseUpHandler = new System.Windows.Forms.MouseEventHandler(ControlMouseUpEvent);
            ControlMouseEnterHandler = new System.EventHandler(ControlMouseEnterEvent);
            ControlMouseLeaveHandler = new System.EventHandler(ControlMouseLeaveEvent);
            ControlDisposedHandler = new System.EventHandler(ControlDisposedEvent);
            ControlGotFocusHandler = new System.EventHandler(ControlGotFocus);
            ControlLostFocusHandler = new System.EventHandler(ControlLostFocus);
            ControlComponentChangingHandler = new System.ComponentModel.Design.ComponentChangingEventHandler(ControlComponentChanging);
            ControlSizeChangedHandler = new System.EventHandler(ControlSizeChanged);
        }
        public SkinInfo(bool designing, System.Windows.Forms.Control control) : this(designing)
        {
            SkinnedControl = control;
        }
        public enum SkinState {
                                Active,
                                Inactive,
                                InactiveMouseOver,
                                ActiveMouseLeave,
                                /// <summary>
                                /// Unknown until the first image change.
                                /// </summary>
                                Unknown
                                    };



        #region +Private data
        private bool _enabled = false;
        private System.Windows.Forms.Control _skinnedControl;

        // used to manage painting
        private bool registered = false;
        private Image _currentImage = null;
        // the tinted copy of one of the skin's images, while it is the current image
        private Image _tintedImage = null;
        // determine if we are in designtime
        private bool designMode = false;
        // the designer is asked once whether to drop a skinned form's border
        private bool borderQuestionAsked = false;
        //to prevent recursion
        private bool resizing = false;

        //  information shared for skin-drag-ability
        private bool moving = false;
        private int oldx = 0;
        private int oldy = 0;

        // track state
        private SkinState _state = SkinState.Unknown;

        // delegates required by events
        private System.Windows.Forms.PaintEventHandler ControlPaintHandler;
        private System.Windows.Forms.MouseEventHandler ControlMouseDownHandler;
        private System.Windows.Forms.MouseEventHandler ControlMouseMoveHandler;
        private System.Windows.Forms.MouseEventHandler ControlMouseUpHandler;
        private System.EventHandler ControlMouseEnterHandler;
        private System.EventHandler ControlMouseLeaveHandler;
        private System.EventHandler ControlDisposedHandler;
        private System.EventHandler ControlGotFocusHandler;
        private System.EventHandler ControlLostFocusHandler;
        private System.ComponentModel.Design.ComponentChangingEventHandler ControlComponentChangingHandler;
        private System.EventHandler ControlSizeChangedHandler;

        #endregion

        #region +Public properties

#region +image, region, background image types
        private Image _activeImage;
        private Image _inactiveImage;
        private Image _inactiveMouseOverImage;
        private Image _activeMouseLeaveImage;
        private Region activeRegion;
        private Region inactiveRegion;
        private Region inactiveMouseOverRegion;
        private Region activeMouseLeaveRegion;
#endregion


        private DrawStyle _inactiveDrawStyle = DrawStyle.None;
        private DrawStyle _inactiveMouseOverDrawStyle = DrawStyle.None;
        private DrawStyle _activeMouseLeaveDrawStyle = DrawStyle.None;

        private TransparentColorSource _activeTransColorSource = TransparentColorSource.UpperLeftPixel;
        private TransparentColorSource _inactiveTransColorSource = TransparentColorSource.UpperLeftPixel;
        private TransparentColorSource _activeMouseLeaveTransColorSource= TransparentColorSource.UpperLeftPixel;
        private TransparentColorSource _inactiveMouseOverTransColorSource = TransparentColorSource.UpperLeftPixel;

        private Color _inactiveTransColor = Color.Fuchsia;
        private Color _activeTransColor = Color.Fuchsia;
        private Color _activeMouseLeaveTransColor = Color.Fuchsia;
        private Color _inactiveMouseOverTransColor = Color.Fuchsia;

        protected Image CurrentImage{
            get{return _currentImage;}
            set{
                    _currentImage = value;
                    // Resizing and repainting happen only while the skin is live. Otherwise the
                    // image is just stored.
                    if((_skinnedControl != null) && Enabled && registered){
                        // Work around that assures that the skinned control is automatically sized
                        // to the size of the image and the images are masked to the control
                        if(_currentImage != null){
                            _skinnedControl.Width = _currentImage.Width;
                            _skinnedControl.Height = _currentImage.Height;
                        }

                        _skinnedControl.Refresh();
            
                    }
            }
        }
        public bool Enabled{
            get{ return _enabled;}
            set{
                // Can't enable if there's no active image
                if (value && (ActiveImage == null))
                    return;

                _enabled = value;

                // Shows the image for the current focus and hover at once, instead of waiting for
                // the next event.
                if(_enabled && SkinnedControl != null && registered){
                    ChangeImage(SkinnedControl.ContainsFocus,MouseIsOver());
                }
            }
        }



        public System.Windows.Forms.Control SkinnedControl{
            get{return _skinnedControl;}
            set{
                
                // if the user sets another control, or null,
                // then we need to clear up all the old
                // references to our event handlers
                if(value != _skinnedControl && registered){ Deregister(); }
                _skinnedControl = value;

                // If the user sets a valid control then
                // we need to hook up the events
                if(!registered){ Register(); }

            }
        }

        public SkinState State{
            get{
                return _state;
            }
        }

        public Image ActiveImage{
            get{return _activeImage;}
            set
            {
                //only re-generate if a new image is set
                if (value != null && (_activeImage != value))
                {
                    // The region is built from the transparency colour and source in force at this
                    // moment, and only when a different image instance is assigned. Changing those
                    // settings later, or assigning the same image again, does not rebuild it.
                    activeRegion = GenerateRegion(value, ActiveTransColor, ActiveTransColorSource);
                }
                // Must disable skin if value is null
                if (value == null)
                {
                    Enabled = false;
                }

                _activeImage = value;

                if(!registered){ Register();}
            }
        }
        public Image InactiveImage{
            get{return _inactiveImage;}
            set
            {
                //only re-generate if a new image is set
                if (value != null && (_inactiveImage != value))
                {
                    inactiveRegion = GenerateRegion(value, InactiveTransColor, InactiveTransColorSource);
                }

                _inactiveImage = value;
            }
        }
        public Image InactiveMouseOverImage{
            get{return _inactiveMouseOverImage;}
            set
            {
                //only re-generate if a new image is set
                if (value != null && (_inactiveMouseOverImage != value))
                {
                    inactiveMouseOverRegion = GenerateRegion(value, InactiveMouseOverTransColor, InactiveMouseOverTransColorSource);
                }

                _inactiveMouseOverImage = value;
            }
        }
        public Image ActiveMouseLeaveImage{
            get{return _activeMouseLeaveImage;}
            set
            {
                //only re-generate if a new image is set
                if (value != null && (_activeMouseLeaveImage != value))
                {
                    activeMouseLeaveRegion = GenerateRegion(value, ActiveMouseLeaveTransColor, ActiveMouseLeaveTransColorSource);
                }

                _activeMouseLeaveImage = value;
            }
        }



        public DrawStyle InactiveDrawStyle{
            get{return _inactiveDrawStyle;}
            set{
            _inactiveDrawStyle = value;
            }
        }

        public DrawStyle InactiveMouseOverDrawStyle{
            get{return _inactiveMouseOverDrawStyle;}
            set{_inactiveMouseOverDrawStyle = value;}
        }

        public DrawStyle ActiveMouseLeaveDrawStyle{
            get{return _activeMouseLeaveDrawStyle;}
            set{_activeMouseLeaveDrawStyle = value;}
        }

        public TransparentColorSource ActiveTransColorSource{
            get{return _activeTransColorSource;}
            set{_activeTransColorSource = value;}
        }
        public TransparentColorSource InactiveTransColorSource{
            get{return _inactiveTransColorSource;}
            set{_inactiveTransColorSource = value;}
        }
        public TransparentColorSource ActiveMouseLeaveTransColorSource{
            get{return _activeMouseLeaveTransColorSource;}
            set{_activeMouseLeaveTransColorSource = value;}
        }
        public TransparentColorSource InactiveMouseOverTransColorSource{
            get{return _inactiveMouseOverTransColorSource;}
            set{_inactiveMouseOverTransColorSource = value;}
        }

        public Color InactiveTransColor{
            get{return _inactiveTransColor;}
            set{_inactiveTransColor = value;}
        }
        public Color ActiveTransColor{
            get{return _activeTransColor;}
            set{_activeTransColor = value;}
        }
        public Color ActiveMouseLeaveTransColor{
            get{return _activeMouseLeaveTransColor;}
            set{_activeMouseLeaveTransColor = value;}
        }
        public Color InactiveMouseOverTransColor{
            get{return _inactiveMouseOverTransColor;}
            set{_inactiveMouseOverTransColor = value;}
        }
        #endregion

        #region +Private methods

        #region skinning painting event handlers
        // Event handlers for painting the skinned control
        protected void ControlPaintEvent(object sender, System.Windows.Forms.PaintEventArgs e){
            Graphics g = e.Graphics;

            // do not paint unless we have a control to paint and are registered
            if(_skinnedControl == null || !registered || !_enabled){ return; }

            // this is here to guarantee that we will
            // always have a valid image to draw with
            // in case the control for some reason gets
            // painted before we get a gotfocus, lostfocus,
            // or mouse enter event
            if(CurrentImage == null){ChangeImage(true,true);}
            // ChangeImage can still leave no image, when no region could be had, so this check is
            // needed after the fallback above.
            if(CurrentImage == null){ return;}

            //if we are painting a form, remove the border
            if (_skinnedControl is Form)
            {
                Form f = (Form)_skinnedControl;
                if (f.FormBorderStyle != FormBorderStyle.None)
                {
                    if (designMode && Enabled)
                    {
                        // At design time the border is removed only if the user agrees, and the
                        // user is asked once, not on every repaint. At run time it is removed
                        // without asking.
                        if (!borderQuestionAsked)
                        {
                            borderQuestionAsked = true;
                            if (MessageBox.Show("Showing a border on shaped forms can cause controls displayed on the form to show up in unexpected locations.  Do you want to fix this problem now?", "Shaped form problem", MessageBoxButtons.YesNo) == DialogResult.Yes)
                            {
                                f.FormBorderStyle = FormBorderStyle.None;
                            }
                        }
                    }
                    else
                    {
                        f.FormBorderStyle = FormBorderStyle.None;
                    }
                }
            }

            // Drawthe calculated image that's does
            // dithering and (if sized larger than
            // the skin image) transparency masking
            g.DrawImage(CurrentImage,_skinnedControl.ClientRectangle);
        }


        protected void ControlMouseDownEvent(object sender, System.Windows.Forms.MouseEventArgs e){
            // only forms can be dragged
            if (!(SkinnedControl is Form)) return;
            if(!registered || !Enabled || designMode){ return; }
            if(!moving){
                moving = true;
                oldx = e.X;
                oldy = e.Y;
            }
        }

        protected void ControlMouseMoveEvent(object sender, System.Windows.Forms.MouseEventArgs e){
            // allow windows to be dragged.  controls may not
            if (moving && _skinnedControl != null && _skinnedControl is Form)
            {
                // The cursor position is in client coordinates, and the form moves under it, so
                // each event's offset from the press point is the movement since the last step.
                // Pressed at (10,10), the next move reads (15,12), so the form shifts 5 right and
                // 2 down and the cursor sits at (10,10) in the form again.
                _skinnedControl.Left = _skinnedControl.Left + (e.X - oldx);
                _skinnedControl.Top = _skinnedControl.Top + (e.Y - oldy);
            }
        }

        protected void ControlMouseUpEvent(object sender, System.Windows.Forms.MouseEventArgs e){
                if(moving){moving = false;}
        }

        /// <summary>
        /// ControlMouseEnterEvent
        /// Whenever the mouse has entered the Control,
        /// determine which version of the skinned image
        /// it needs to draw with, and then paints.
        /// </summary>
        /// <param name="sender">the object, who triggerred the event</param>
        /// <param name="e">the eventargs</param>
        protected void ControlMouseEnterEvent(object sender, System.EventArgs e) {
            if(_skinnedControl == null || !registered || !_enabled){ return;}
            ChangeImage(_skinnedControl.ContainsFocus, true);
        }

        /// <summary>
        /// ControlMouseLeaveEvent
        /// Whenever the mouse has left the Control,
        /// determine which version of the skinned image
        /// it needs to draw with, and then paints.
        /// </summary>
        /// <param name="sender">the object, who triggerred the event</param>
        /// <param name="e">the eventargs</param>
        protected void ControlMouseLeaveEvent(object sender, System.EventArgs e) {
            if(_skinnedControl == null || !registered || !_enabled){ return;}
            ChangeImage(_skinnedControl.ContainsFocus, false);
        }

        /// <summary>
        /// ControlGotFocus
        /// Whenever the control (or a descendant control)
        /// has gotten focus, determine which version of the
        /// skinned image it needs to draw with, and then paint
        /// </summary>
        /// <param name="sender">the object, who triggerred the event</param>
        /// <param name="e">the eventargs</param>
        protected void ControlGotFocus(object sender, System.EventArgs e) {
            if(_skinnedControl == null || !registered || !_enabled){ return;}
			// ContainsFocus is used instead of assuming true, so focus moving to a child control
			// still counts as focused.
			ChangeImage(_skinnedControl.ContainsFocus, MouseIsOver());
        }

        
        /// <summary>
        /// ControlLostFocus
        /// Whenever the control (or a descendant control)
        /// has lost focus, determin which version of the
        /// skinned image it needs to draw with, and then
        /// paint
        /// </summary>
        /// <param name="sender">the object, who triggerred the event</param>
        /// <param name="e">the eventargs</param>
        protected void ControlLostFocus(object sender, System.EventArgs e) {
            if(_skinnedControl == null || !registered || !_enabled){ return;}
			// Losing focus to a child control leaves ContainsFocus true, so the active image
			// stays.
			ChangeImage(_skinnedControl.ContainsFocus, MouseIsOver());
        }

        
        private void ControlSizeChanged(object sender, System.EventArgs e) {
            if(_skinnedControl == null || !registered || resizing || !_enabled){ return; }
            // At design time the control snaps to the active image. At run time it snaps to the
            // image currently shown.
            if(designMode && _activeImage != null){
				if(_skinnedControl.Width != _activeImage.Width || _skinnedControl.Height != _activeImage.Height){
					// Setting Width and then Height each raise SizeChanged again; the flag makes
					// those nested calls return at once instead of resizing over and over.
					resizing = true; // blocks recursion
					try{
						_skinnedControl.Width = _activeImage.Width;
						_skinnedControl.Height = _activeImage.Height;
					}
					finally{
						// Cleared in finally so a throw from the size setters doesn't leave every
						// later resize ignored.
						resizing = false; // makes sure we can still resize in the future
					}
				}
            }
            else if(!designMode && CurrentImage != null && Enabled){
                if(_skinnedControl.Width != CurrentImage.Width || _skinnedControl.Height != CurrentImage.Height){
                    try{
                        resizing = true;
                        _skinnedControl.Width = CurrentImage.Width;
                        _skinnedControl.Height = CurrentImage.Height;
                    }
                    finally{
                        resizing = false;
                    }
                }
            }
        }

        protected void ControlComponentChanging(object sender, System.ComponentModel.Design.ComponentChangingEventArgs e){
        }
        /// <summary>
        /// The control is gone, so only the reference and the flag are dropped.
        /// </summary>
        protected void ControlDisposedEvent(object sender, System.EventArgs e){
            registered = false;
            _skinnedControl = null;
        }
        #endregion




        #endregion

        #region +Installation methods

		public void Register() {
			
			// only do something if we have a valid control and are not registered
			if(registered || _skinnedControl == null || _activeImage == null){ return; }


			// Without a border the outer size set below equals the client area, so the image and
			// its region line up with the client area.
			if(_skinnedControl is Form && !designMode){
				((Form)_skinnedControl).FormBorderStyle = FormBorderStyle.None;
			}
			
			// use the size of the base image in case we
			// are skinning a control container like forms or panels
			_skinnedControl.Width = _activeImage.Width;
			_skinnedControl.Height = _activeImage.Height;

			// Invalidate resets the window handle to null
			// so Windows XP Skins will not paint unless
			// we do this
			_skinnedControl.Invalidate();

			// At design time only painting and size snapping are hooked. There is no shape, drag,
			// hover or focus handling, so the designer shows the full rectangle.
			if(designMode){
				_skinnedControl.Paint += ControlPaintHandler;
				_skinnedControl.SizeChanged += ControlSizeChangedHandler;
				registered = true;
				return;
			}


			SetSkinnedControlRegion(activeRegion);

			_skinnedControl.Paint += ControlPaintHandler;
			_skinnedControl.MouseDown += ControlMouseDownHandler;
			_skinnedControl.MouseMove += ControlMouseMoveHandler;
			_skinnedControl.MouseUp += ControlMouseUpHandler;
			_skinnedControl.MouseEnter += ControlMouseEnterHandler;
			_skinnedControl.MouseLeave += ControlMouseLeaveHandler;
			_skinnedControl.Disposed += ControlDisposedHandler;
			_skinnedControl.GotFocus += ControlGotFocusHandler;
			_skinnedControl.LostFocus += ControlLostFocusHandler;
			_skinnedControl.SizeChanged += ControlSizeChangedHandler;

			if (_skinnedControl is IComponentChangeService)
			{
				((IComponentChangeService)_skinnedControl).ComponentChanging += new ComponentChangingEventHandler(ControlComponentChanging);
			}

			// Set last. The event handlers check this flag, so they ignore anything raised during
			// the setup above.
			registered = true;
        }
        public void Register(Control control){
            // a skin registered to another control lets that one go first
            if(control != _skinnedControl){ Deregister(); }
            _skinnedControl = control;
            Register();
        }
        public void Deregister(){
            if(!registered){ return; }
            if(_skinnedControl != null){

                SetSkinnedControlRegion(null);

                // Mirrors the design-time branch of Register, which hooked only Paint and
                // SizeChanged.
                if(designMode){
                    _skinnedControl.Paint -= ControlPaintHandler;
                    _skinnedControl.SizeChanged -= ControlSizeChangedHandler;
                    _skinnedControl.Invalidate();
                    registered = false;
                    return;
                }

                _skinnedControl.Paint -= ControlPaintHandler;
                _skinnedControl.MouseDown -= ControlMouseDownHandler;
                _skinnedControl.MouseMove -= ControlMouseMoveHandler;
                _skinnedControl.MouseUp -= ControlMouseUpHandler;
                _skinnedControl.MouseEnter -= ControlMouseEnterHandler;
                _skinnedControl.MouseLeave -= ControlMouseLeaveHandler;
                _skinnedControl.Disposed -= ControlDisposedHandler;
                _skinnedControl.GotFocus -= ControlGotFocusHandler;
                _skinnedControl.LostFocus -= ControlLostFocusHandler;
                _skinnedControl.SizeChanged -= ControlSizeChangedHandler;
                if (_skinnedControl is IComponentChangeService)
                {
                    ((IComponentChangeService)_skinnedControl).ComponentChanging -= ControlComponentChangingHandler;
                }
                _skinnedControl.Refresh();

            }
            registered = false;
        }

        /// <summary>
        /// Manipulate the supplied image with drawingStyle
        /// </summary>
        /// <param name="baseImage">an image that we wish to draw</param>
        /// <param name="drawingStyle">the 'style' in which we wish to manipulate it</param>
        /// <returns></returns>
        public Image TintImage(Image baseImage, DrawStyle drawingStyle) {
            Image newImage;


            // if there is no manipulation...
            switch (drawingStyle) {
              case DrawStyle.UseImage:
              { return baseImage;}
              case DrawStyle.None:
              { return baseImage;}
              default:
                // Each tint works on a new copy, so the stored images are never changed. UseImage
                // and None return the same instance.
                newImage = (Image)(baseImage.Clone());
                ImageProcess.LightenDarkenImage(newImage, baseImage, drawingStyle);
                return newImage;
            }
        }

        /// <summary>
        /// Generates a region from an image
        /// </summary>
        /// <param name="baseImage"></param>
        /// <param name="transColor"></param>
        /// <param name="transColorSource"></param>
        /// <returns></returns>
        protected Region GenerateRegion(Image baseImage, Color transColor, TransparentColorSource transColorSource)
        {
            // Copies into a Bitmap so any Image subtype can be scanned for transparent pixels.
            Bitmap bitmap = new Bitmap(baseImage);
            return(RegionGen.BitmapToRegion(bitmap, transColorSource, transColor, false));
        }

        /// <summary>
        /// Picks the image, region and state for a focus and hover combination. Each missing image
        /// falls back to the active or inactive image, tinted by the matching draw style. Regions
        /// are built once and cached here. With no control, the plain active settings are returned.
        /// </summary>
        internal ImageInfo GetImageInformation(bool formIsFocused, bool mouseIsOver)
        {
            ImageInfo imageInfo = new ImageInfo();
            imageInfo.BaseImage = _activeImage;
            imageInfo.TransColor = _activeTransColor;
            imageInfo.TransColorSource = _activeTransColorSource;
            imageInfo.DrawingStyle = DrawStyle.None;
            
            //only re-generated if it hasn't been created already
            if (activeRegion == null)
            {
                activeRegion = GenerateRegion(imageInfo.BaseImage, imageInfo.TransColor, imageInfo.TransColorSource);
            }
            imageInfo.Region = activeRegion;

            
            imageInfo.State = SkinState.Active;

            // for emulation
            if (_skinnedControl == null) { return imageInfo; }

            if (formIsFocused) 
            {
                if (!mouseIsOver) 
                {
                    imageInfo.State = SkinState.ActiveMouseLeave;
                    if (_activeMouseLeaveImage != null) 
                    {
                        imageInfo.BaseImage = _activeMouseLeaveImage;
                        imageInfo.TransColor = _activeMouseLeaveTransColor;
                        imageInfo.TransColorSource = _activeMouseLeaveTransColorSource;

                        //only re-generated if it hasn't been created already
                        if (activeMouseLeaveRegion == null)
                        {
                            activeMouseLeaveRegion = GenerateRegion(imageInfo.BaseImage, imageInfo.TransColor, imageInfo.TransColorSource);
                        }
                        imageInfo.Region = activeMouseLeaveRegion;
                    }
                    else 
                    {
                        // Tint the foreImage
                        imageInfo.DrawingStyle = _activeMouseLeaveDrawStyle;
                        imageInfo.BaseImage = TintImage(imageInfo.BaseImage, imageInfo.DrawingStyle);
                    }
                }
            }
            else 
            {
                // True only when there is no inactive image. Then the active image stands in and
                // gets the inactive draw style, but only when the mouse is away.
                bool noInactiveDrawStyle = true;
                if (InactiveImage != null) 
                {
                    imageInfo.BaseImage = InactiveImage;
                    imageInfo.TransColor = InactiveTransColor;
                    imageInfo.TransColorSource = InactiveTransColorSource;

                    //only re-generated if it hasn't been created already
                    if (inactiveRegion == null)
                    {
                        inactiveRegion = GenerateRegion(imageInfo.BaseImage, imageInfo.TransColor, imageInfo.TransColorSource);
                    }
                    imageInfo.Region = inactiveRegion;
                    noInactiveDrawStyle = false;
                }
                else 
                {
                    imageInfo.DrawingStyle = InactiveDrawStyle;
                }

                imageInfo.State = SkinState.Inactive;

                if (mouseIsOver) 
                {
                    imageInfo.State = SkinState.InactiveMouseOver;
                    if (_inactiveMouseOverImage != null) 
                    {
                        imageInfo.BaseImage = _inactiveMouseOverImage;
                        imageInfo.TransColor = _inactiveMouseOverTransColor;
                        imageInfo.TransColorSource = _inactiveMouseOverTransColorSource;

                        //only re-generated if it hasn't been created already
                        if (inactiveMouseOverRegion == null)
                        {
                            inactiveMouseOverRegion = GenerateRegion(imageInfo.BaseImage, imageInfo.TransColor, imageInfo.TransColorSource);
                        }
                        imageInfo.Region = inactiveMouseOverRegion;
                    }
                    else 
                    {
                        // Tint the foreImage
                        imageInfo.DrawingStyle = _inactiveMouseOverDrawStyle;
                        imageInfo.BaseImage = TintImage(imageInfo.BaseImage, imageInfo.DrawingStyle);
                    }
                }
                else 
                {
                    // Tint the inactive form
                    if (noInactiveDrawStyle) 
                    {
                        imageInfo.BaseImage = TintImage(imageInfo.BaseImage, _inactiveDrawStyle);
                    }
                }
            }
            return imageInfo;
        }
        
        protected void SetSkinnedControlRegion(Region region){
            // Does nothing while disabled or at design time. So neither the shape set in Register
            // nor its removal in Deregister takes effect then.
            if(_skinnedControl == null || designMode || !Enabled){ return;}
            if(region != null){
                // The cached region is reused on later state changes, so the control gets its own
                // copy.
                Region clone = region.Clone();

                _skinnedControl.Region = clone;
            }else{
                _skinnedControl.Region = null;
            }
        }

        // Runs through all the logic needed to
        // determine which version of the skinned
        // image to show and then paints the control
        // with the new image.
        protected void ChangeImage(bool formIsFocused, bool mouseIsOver) {
            if(_skinnedControl == null || !_enabled){ return; }

            ImageInfo imageInfo = GetImageInformation(formIsFocused, mouseIsOver);

            // If the chosen state has no region, the call returns before the state, shape, size or
            // image change, so the previous ones stay.
            if (imageInfo.Region == null)
                return;

            _state = imageInfo.State;

            SetSkinnedControlRegion(imageInfo.Region);

                // The control takes the size of the chosen image, so a tinted or alternate image
                // of another size resizes it.
                _skinnedControl.Width = imageInfo.BaseImage.Width;
                _skinnedControl.Height = imageInfo.BaseImage.Height;


            CurrentImage = imageInfo.BaseImage;
            // a tinted copy made for the image shown until now is not needed again
            if (_tintedImage != null && _tintedImage != CurrentImage) _tintedImage.Dispose();
            _tintedImage = (CurrentImage != _activeImage && CurrentImage != _inactiveImage
                && CurrentImage != _inactiveMouseOverImage && CurrentImage != _activeMouseLeaveImage) ? CurrentImage : null;
            // cause a re-draw
            _skinnedControl.Refresh();

        }

        /// <summary>
        /// Focus changes carry no mouse position, so hover is worked out from the cursor position
        /// against the client rectangle.
        /// </summary>
        protected bool MouseIsOver() {
            if(_skinnedControl == null){ return false; }
            System.Drawing.Point ptCtrl = _skinnedControl.PointToClient(Control.MousePosition);
            return(_skinnedControl.ClientRectangle.Contains(ptCtrl));
        }
        #endregion


		#region +ICloneable members
		/// <summary>
		/// Required ICloneable Member
		/// Returns a clone of this SkinInfo item.
		/// </summary>
		/// <returns>A SkinInfo item with identical set of properties.</returns>
		public object Clone(){
			// Images and settings are copied, but not the control, the regions or the design flag.
			// The clone is unattached and rebuilds its regions on first use through
			// GetImageInformation.
			SkinInfo clone = new SkinInfo();

			clone._activeImage = this._activeImage;
			clone._activeMouseLeaveDrawStyle = this._activeMouseLeaveDrawStyle;
			clone._activeMouseLeaveImage = this._activeMouseLeaveImage;
			clone._activeMouseLeaveTransColor = this._activeMouseLeaveTransColor;
			clone._activeMouseLeaveTransColorSource = this._activeMouseLeaveTransColorSource;
			clone._activeTransColor = this._activeTransColor;
			clone._activeTransColorSource = this._activeTransColorSource;
			clone._enabled = this._enabled;
			clone._inactiveDrawStyle = this._inactiveDrawStyle;
			clone._inactiveImage = this._inactiveImage;
			clone._inactiveMouseOverDrawStyle = this._inactiveMouseOverDrawStyle;
			clone._inactiveMouseOverImage = this._inactiveMouseOverImage;
			clone._inactiveMouseOverTransColor = this._inactiveMouseOverTransColor;
			clone._inactiveMouseOverTransColorSource = this._inactiveMouseOverTransColorSource;
			clone._inactiveTransColor = this._inactiveTransColor;
			clone._inactiveTransColorSource = this._inactiveTransColorSource;

			return clone;
		}
		#endregion


        #region +IDisposable member
        /// <summary>
        /// Required IDisposable member
        /// Releases resources and deregisters (cleans up) the instance.
        /// </summary>
        public void Dispose(){
            Deregister();
        }
        #endregion





    }

    /// <summary>
    /// How an image is tinted before it is drawn.
    /// </summary>
    public enum DrawStyle {
        None,
        UseImage,
        Light,
        LightLight,
        Dark,
        DarkDark,
        Gray,
        LightGray,
        LightLightGray,
        DarkGray,
        DarkDarkGray
    }

    /// <summary>
    /// Which corner pixel of an image gives its transparent colour; Custom keeps the colour given.
    /// </summary>
    public enum TransparentColorSource {
        UpperLeftPixel,
        UpperRightPixel,
        LowerLeftPixel,
        LowerRightPixel,
        Custom
    }

    /// <summary>
    /// The image, transparency, region and state chosen for one focus and hover combination.
    /// </summary>
    internal class ImageInfo {
        public Image BaseImage;
        public Color TransColor;
        public TransparentColorSource TransColorSource;
        public DrawStyle DrawingStyle;
        public Region Region;
        public SkinInfo.SkinState State;
    }
}
