namespace BriviNix.ElementsEx {
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Drawing;
    using System.Drawing.Design;
    using BriviNix.ElementsEx.Bitmaps;
    using BriviNix.ElementsEx.Design;

    /// <summary>
    /// An extender used to 'skin' a control.
    /// </summary>
    [Serializable()]
    [ProvideProperty("Skin", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("SkinEnabled", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("SkinnedConrol", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveImage", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveImage", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveMouseOverImage", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveMouseOverDrawStyle", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveMouseLeaveImage", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveMouseLeaveDrawStyle", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveDrawStyle", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveTransColorSource", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveTransColorSource", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveMouseOverTransColorSource", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveMouseLeaveTransColorSource", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveTransColor", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveTransColor", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("InactiveMouseOverTransColor", typeof(System.Windows.Forms.Form))]
    [ProvideProperty("ActiveMouseLeaveTransColor", typeof(System.Windows.Forms.Form))]
    [ToolboxItem(true), ToolboxBitmap(typeof(BriviNix.ElementsEx.Bitmaps.Utilities), "ShapedControl.bmp")]
    public class ShapedControl : ExBaseComponent, System.ComponentModel.IExtenderProvider {
        private Hashtable skins = new Hashtable();
        /// <summary>
        /// Initializes a new instance of the <see cref="BriviNix.ElementsEx.ShapedControl"/> class.
        /// </summary>
        public ShapedControl() {}

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="container">The container the instance will be added to.</param>
        public ShapedControl(System.ComponentModel.IContainer container) {
            container.Add(this);
        }

        /// <summary>
        /// Gets or sets the SkinInfo information for the specified <see cref="System.Windows.Forms.Control"/>.
        /// </summary>
        public SkinInfo this[System.Windows.Forms.Control index] {
            get {
                if (skins[index] == null)
                    return null;
                return (SkinInfo) skins[index];
            }
            set {
                skins[index] = value;
            }
        }

        /// <summary>
        /// Adds property value linking support for ShapedControl.
        /// </summary>
        /// <param name="extendee">The object to receive the extended properties.</param>
        /// <returns>true if this object can provide any extender properties to the specified extendee object, otherwise, this object just returns false.</returns>
        public bool CanExtend(object extendee) {
            return extendee is System.Windows.Forms.Form;
        }

        /// <summary>
        /// Releases all resources used by this <see cref="BriviNix.ElementsEx.ShapedControl"/>.
        /// </summary>
        /// <param name="disposing">True to release both managed and unmanaged resources; False to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing) {
            base.Dispose (disposing);
            foreach (SkinInfo skin in skins.Values) {
                skin.Deregister ();
            }
        }
        /// <summary>
        /// Gets or sets the SkinInfo for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the SkinInfo on.</param>
        [RefreshProperties(RefreshProperties.All)]
        [Editor(typeof(ShapedControlDesigner), typeof(UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("Skin")]
        [TypeConverter(typeof(BriviNix.ElementsEx.Design.SkinTypeConverter))]
        public SkinInfo GetSkin(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo) skins[extendee];
            if (skin != null) {
                return skin;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin;
            }
            return null;
        }
        /// <summary>
        /// Gets or sets the SkinInfo for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the SkinInfo on.</param>
        /// <param name="value">The new SkinInfo assigned to the Control.</param>
        [Category("Skin")]
        [Editor(typeof(ShapedControlDesigner), typeof(UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [RefreshProperties(RefreshProperties.All)]
        [TypeConverter(typeof(BriviNix.ElementsEx.Design.SkinTypeConverter))]
        public void SetSkin(System.Windows.Forms.Control extendee, SkinInfo value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form) extendee;
                SkinInfo skin = (SkinInfo) skins[extendee];
                System.ComponentModel.Design.IComponentChangeService cs = null;
                if (this.DesignMode && this.Site != null) {
                    System.ComponentModel.Design.IDesignerHost host = (System.ComponentModel.Design.IDesignerHost) this.Site.GetService(typeof(System.ComponentModel.Design.IDesignerHost));
                    if (host != null) {
                        cs = (System.ComponentModel.Design.IComponentChangeService) host.GetService(typeof(System.ComponentModel.Design.IComponentChangeService));
                        if (cs != null)
                            cs.OnComponentChanging(extendee, null);
                    }
                }
                if (value == null)
                    value = new SkinInfo(this.DesignMode, extendee);
                if (skin == null) {
                    value.Register(extendee);
                    skins.Add(extendee, value);
                } else {
                    skin.Deregister();
                    if (value.SkinnedControl == null)
                        value.Register(extendee);
                    skins[extendee] = value;
                }
                if (cs != null) {
                    cs.OnComponentChanged(extendee, null, null, null);
                }
                extendee.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets whether the skin is enabled for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the Enabled property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        public bool GetSkinEnabled(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo) skins[extendee];
            if (skin != null) {
                return skin.Enabled;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.Enabled;
            }
            return false;
        }

        /// <summary>
        /// Gets or sets whether the skin is enabled for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the Enabled property on.</param>
        /// <param name="value">Whether the skin is enabled for the Control.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetSkinEnabled(System.Windows.Forms.Control extendee, bool value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form) extendee;
                SkinInfo skin = (SkinInfo) skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.Enabled = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                } else {
                    if (skin.SkinnedControl == null)
                        skin.Register(extendee);
                    skin.Enabled = value;
                }
                extendee.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the active image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveImage property on.</param>
        [Browsable(false)]
        [Category("Skin")]
        public Image GetActiveImage(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo) skins[extendee];
            if (skin != null) {
                return skin.ActiveImage;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return null;
            }
            return null;
        }

        /// <summary>
        /// Gets or sets the active image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveImage property on.</param>
        /// <param name="value">The form's new active image.</param>
        [Browsable(false)]
        [Category("Skin")]
        public void SetActiveImage(System.Windows.Forms.Control extendee, Image value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form) extendee;
                SkinInfo skin = (SkinInfo) skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveImage = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveImage = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveImage property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        public Image GetInactiveImage(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveImage;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return null;
            }
            return null;
        }
        /// <summary>
        /// Gets or sets the inactive image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveImage property on.</param>
        /// <param name="value">The form's new inactive image.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveImage(System.Windows.Forms.Control extendee, Image value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveImage = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveImage = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive mouse-over image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverImage property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        public Image GetInactiveMouseOverImage(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveMouseOverImage;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return null;
            }
            return null;
        }
        /// <summary>
        /// Gets or sets the inactive mouse-over image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverImage property on.</param>
        /// <param name="value">The form's new inactive mouse-over image.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveMouseOverImage(System.Windows.Forms.Control extendee, Image value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveMouseOverImage = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveMouseOverImage = value;
            }
        }

        /// <summary>
        /// Gets or sets the active mouse-leave image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveImage property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        public Image GetActiveMouseLeaveImage(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.ActiveMouseLeaveImage;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return null;
            }
            return null;
        }
        /// <summary>
        /// Gets or sets the active mouse-leave image for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveImage property on.</param>
        /// <param name="value">The form's new active mouse-leave image.</param>
        [Browsable(false)]
        [Category("Skin")]
        public void SetActiveMouseLeaveImage(System.Windows.Forms.Control extendee, Image value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveMouseLeaveImage = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveMouseLeaveImage = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive draw style for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveDrawStyle property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(DrawStyle.None)]
        public DrawStyle GetInactiveDrawStyle(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveDrawStyle;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return DrawStyle.None;
            }
            return DrawStyle.None;
        }
        /// <summary>
        /// Gets or sets the inactive draw style for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveDrawStyle property on.</param>
        /// <param name="value">The form's new inactive draw style.</param>
        [Browsable(false)]
        [Category("Skin")]
        public void SetInactiveDrawStyle(System.Windows.Forms.Control extendee, DrawStyle value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveDrawStyle = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveDrawStyle = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive mouse-over draw style for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverDrawStyle property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(DrawStyle.None)]
        public DrawStyle GetInactiveMouseOverDrawStyle(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveMouseOverDrawStyle;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return DrawStyle.None;
            }
            return DrawStyle.None;
        }
        /// <summary>
        /// Gets or sets the inactive mouse-over draw style for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverDrawStyle property on.</param>
        /// <param name="value">The form's new inactive mouse-over draw style.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveMouseOverDrawStyle(System.Windows.Forms.Control extendee, DrawStyle value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveMouseOverDrawStyle = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveMouseOverDrawStyle = value;
            }
        }

        /// <summary>
        /// Gets or sets the active mouse-leave draw style for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveDrawStyle property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(DrawStyle.None)]
        public DrawStyle GetActiveMouseLeaveDrawStyle(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.ActiveMouseLeaveDrawStyle;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return DrawStyle.None;
            }
            return DrawStyle.None;
        }
        /// <summary>
        /// Gets or sets the active mouse-leave draw style for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveDrawStyle property on.</param>
        /// <param name="value">The form's new active mouse-leave draw style.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetActiveMouseLeaveDrawStyle(System.Windows.Forms.Control extendee, DrawStyle value) {
            if(extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveMouseLeaveDrawStyle = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveMouseLeaveDrawStyle = value;
            }
        }

        /// <summary>
        /// Gets or sets the active transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveTransColorSource property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(TransparentColorSource.UpperLeftPixel)]
        public TransparentColorSource GetActiveTransColorSource(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.ActiveTransColorSource;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.ActiveTransColorSource;
            }
            return TransparentColorSource.UpperLeftPixel;
        }
        /// <summary>
        /// Gets or sets the active transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveTransColorSource property on.</param>
        /// <param name="value">The form's new active transparent color source.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetActiveTransColorSource(System.Windows.Forms.Control extendee, TransparentColorSource value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveTransColorSource = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveTransColorSource = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveTransColorSource property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(TransparentColorSource.UpperLeftPixel)]
        public TransparentColorSource GetInactiveTransColorSource(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveTransColorSource;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.InactiveTransColorSource;
            }
            return TransparentColorSource.UpperLeftPixel;
        }
        /// <summary>
        /// Gets or sets the inactive transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveTransColorSource property on.</param>
        /// <param name="value">The form's new inactive transparent color source.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveTransColorSource(System.Windows.Forms.Control extendee, TransparentColorSource value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveTransColorSource = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveTransColorSource = value;
            }
        }

        /// <summary>
        /// Gets or sets the active mouse-leave transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveTransColorSource property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(TransparentColorSource.UpperLeftPixel)]
        public TransparentColorSource GetActiveMouseLeaveTransColorSource(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.ActiveMouseLeaveTransColorSource;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.ActiveMouseLeaveTransColorSource;
            }
            return TransparentColorSource.UpperLeftPixel;
        }
        /// <summary>
        /// Gets or sets the active mouse-leave transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveTransColorSource property on.</param>
        /// <param name="value">The form's new active mouse-leave transparent color source.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetActiveMouseLeaveTransColorSource(System.Windows.Forms.Control extendee, TransparentColorSource value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveMouseLeaveTransColorSource = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveMouseLeaveTransColorSource = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive mouse-over transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverTransColorSource property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(TransparentColorSource.UpperLeftPixel)]
        public TransparentColorSource GetInactiveMouseOverTransColorSource(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveMouseOverTransColorSource;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.InactiveMouseOverTransColorSource;
            }
            return TransparentColorSource.UpperLeftPixel;
        }
        /// <summary>
        /// Gets or sets the inactive mouse-over transparent color source for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverTransColorSource property on.</param>
        /// <param name="value">The form's new inactive mouse-over transparent color source.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveMouseOverTransColorSource(System.Windows.Forms.Control extendee, TransparentColorSource value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee);
                    skin.InactiveMouseOverTransColorSource = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveMouseOverTransColorSource = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveTransColor property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(typeof(Color), "Fuchsia")]
        public Color GetInactiveTransColor(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveTransColor;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.InactiveTransColor;
            }
            return Color.Fuchsia;
        }
        /// <summary>
        /// Gets or sets the inactive transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveTransColor property on.</param>
        /// <param name="value">The form's new inactive transparent color.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveTransColor(System.Windows.Forms.Control extendee, Color value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveTransColor = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveTransColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the active transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveTransColor property on.</param>
        [Category("Skin")]
        [Browsable(false)]
        [DefaultValue(typeof(Color), "Fuchsia")]
        public Color GetActiveTransColor(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.ActiveTransColor;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.ActiveTransColor;
            }
            return Color.Fuchsia;
        }
        /// <summary>
        /// Gets or sets the active transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveTransColor property on.</param>
        /// <param name="value">The form's new active transparent color.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetActiveTransColor(System.Windows.Forms.Control extendee, Color value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveTransColor = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveTransColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the active mouse-leave transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveTransColor property on.</param>
        [Browsable(false)]
        [DefaultValue(typeof(Color), "Fuchsia")]
        [Category("Skin")]
        public Color GetActiveMouseLeaveTransColor(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.ActiveMouseLeaveTransColor;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.ActiveMouseLeaveTransColor;
            }
            return Color.Fuchsia;
        }
        /// <summary>
        /// Gets or sets the active mouse-leave transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the ActiveMouseLeaveTransColor property on.</param>
        /// <param name="value">The form's new active mouse-leave transparent color.</param>
        [Browsable(false)]
        [Category("Skin")]
        public void SetActiveMouseLeaveTransColor(System.Windows.Forms.Control extendee, Color value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.ActiveMouseLeaveTransColor = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.ActiveMouseLeaveTransColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the inactive mouse-over transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverTransColor property on.</param>
        [Category("Skin")]
        [DefaultValue(typeof(Color), "Fuchsia")]
        [Browsable(false)]
        public Color GetInactiveMouseOverTransColor(System.Windows.Forms.Control extendee) {
            SkinInfo skin = (SkinInfo)skins[extendee];
            if (skin != null) {
                return skin.InactiveMouseOverTransColor;
            }
            if (extendee is System.Windows.Forms.Form) {
                skin = new SkinInfo(this.DesignMode, extendee);
                skin.Register(extendee);
                skins.Add(extendee, skin);
                return skin.InactiveMouseOverTransColor;
            }
            return Color.Fuchsia;
        }
        /// <summary>
        /// Gets or sets the inactive mouse-over transparent color for the specified System.Windows.Forms.Control.
        /// </summary>
        /// <param name="extendee">The System.Windows.Forms.Control to read or set the InactiveMouseOverTransColor property on.</param>
        /// <param name="value">The form's new inactive mouse-over transparent color.</param>
        [Category("Skin")]
        [Browsable(false)]
        public void SetInactiveMouseOverTransColor(System.Windows.Forms.Control extendee, Color value) {
            if (extendee is System.Windows.Forms.Form) {
                System.Windows.Forms.Form form = (System.Windows.Forms.Form)extendee;
                SkinInfo skin = (SkinInfo)skins[extendee];
                if (skin == null) {
                    skin = new SkinInfo(this.DesignMode, extendee); skin.InactiveMouseOverTransColor = value;
                    skin.Register(extendee);
                    skins.Add(extendee, skin);
                    return;
                }
                if (skin.SkinnedControl == null)
                    skin.Register(extendee);
                skin.InactiveMouseOverTransColor = value;
            }
        }
    }
}
