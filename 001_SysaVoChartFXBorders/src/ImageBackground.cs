/*
 * Paints an image as a background adornment, either stretched, unscaled, tiled or centered in the
 * area the host lays out. RecalcLayout records that area, and IAdornment.Draw places the image
 * against it using the paint offset while keeping output inside the screen rectangle it receives.
 * The public Draw overload wraps a plain Graphics for the same path. The image's pixel format is
 * cached whenever the image is set or loaded, so drawing can decide whether to fill a solid
 * background under transparent pixels. Disposing the adornment disposes the image it holds.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.ComponentModel;

using SysaVo.ChartFX.Base;
using SysaVo.ChartFX.Borders.Design;

namespace SysaVo.ChartFX.Borders
{
	/// <summary>
	/// Provides background with a specified image. 
	/// </summary>
	/// <remarks>
	/// SysaVo makes provision for developers to add their own custom
	/// objects as an extension of the control. With the support of adornments 
	/// it is possible to add or modify the appearance of certain parts of 
	/// the control. An adornment is an object that takes some portion
	/// of the control's total area (using rectangular coordinates 
	/// relative to designated parts of the control's predefined layout) and renders
	/// a subtle or compelling visual representation which adds to the 
	/// look and feel of the control. Attributes such as colors and fonts 
	/// can customize the adornment's appearance. An adornment may also have
	/// graphic properties.
	/// <para>
	/// The adornments currently supplied with the control represent well the
	/// types of adornments a developer might want to implement. Developers
	/// can draw into a graphics instance and customize the adornment extensively.
	/// </para>
	/// </remarks>
	/// <seealso cref="ShadowBorder"/>
	/// <seealso cref="Bevel"/>
	/// <seealso cref="GradientBackground"/>
	[TypeConverter(typeof(InstanceDescriptorConverter))]
	public class ImageBackground : MarshalByRefObject, IAdornment, IDisposable, IPersistable, IBackAdornment
    {
        /// <summary>
        /// Placement mode; Serialize and the DefaultValue attribute both treat Stretch as the
        /// default.
        /// </summary>
        private ImageMode m_mode;
        private Image m_img;
        private Rectangle m_areaTo;
        private IAdornmentHost m_host;
        /// <summary>
        /// Fill color for uncovered or transparent areas. When it is Empty, FillBackground uses the
        /// color supplied at draw time.
        /// </summary>
        private Color m_backColor;
        /// <summary>
        /// Cached from the image so that Draw can test its alpha flags without touching the image.
        /// Undefined when there is no image.
        /// </summary>
        private PixelFormat m_pixelFormat;

        public ImageBackground()
        {
        }

        public ImageBackground(string path)
        {
            // Goes through the Image setter so the pixel format is cached.
            Image = Image.FromFile(path);
        }

        public ImageBackground(Image image)
        {
            Image = image;

        }

        /// <summary>
        /// The image is assigned directly here rather than through the setter, so on load the pixel
        /// format is recomputed by hand.
        /// </summary>
        void IPersistable.Serialize(bool bSaving, IPersistBase pstore)
        {
            m_mode = (ImageMode)pstore.Serialize("Mode", m_mode, ImageMode.Stretch);
            pstore.Serialize("Image", ref m_img, ObjFlags.Arbitrary);
            if (!bSaving)
                m_pixelFormat = (m_img == null) ? PixelFormat.Undefined : m_img.PixelFormat;
            pstore.Serialize("BackColor", ref m_backColor, Color.Empty);
        }

        /// <summary>
        /// Wraps a plain Graphics and draws the whole adornment through the interface Draw, then
        /// detaches the Graphics from the wrapper.
        /// </summary>
        public void Draw(Graphics g, Rectangle r, Color clrExternal)
        {
            GraphicsEx gx = new GraphicsEx(g);
            AdornmentInfo ainfo = new AdornmentInfo();
            
            ainfo.clrExternal = clrExternal;

            PaintInfo pinfo = new PaintInfo();
            pinfo.adornment = this;
            pinfo.gx = gx;
            ((IAdornment)this).Draw(AdornmentItem.Entire, gx, ref r, ref ainfo, ref pinfo);
            gx.Graphics = null;
        }

        /// <summary>
        /// rect is where the image is positioned; screenRect bounds what gets painted.
        /// </summary>
        AdornmentFlags IAdornment.Draw(AdornmentItem item, IGraphicsEx g, ref  Rectangle screenRect, ref AdornmentInfo info, ref PaintInfo pinfo)
        {
            // Extract the area to paint as a rectangle.
            Rectangle rect;

            if (m_areaTo.IsEmpty)
            {
                rect = screenRect;
            }
            else
            {
                rect = m_areaTo;
            }

            // With no image, nothing is painted and the host is told so.
            if (m_img == null)
            {
                return AdornmentFlags.None;
            }

            Size size = m_img.Size;
            Rectangle rc = new Rectangle();

            // adjustments for rect
            if ((pinfo.paintBar & PaintBarFlags.Negative) == 0)
            {
                rect.Offset(-info.ptOffset.X, -info.ptOffset.Y);
            }
            else if ((pinfo.paintBar & PaintBarFlags.Entire) == 0)
            {
                rect = screenRect;
            }

            switch (m_mode)
            {
                case ImageMode.Stretch:
                    {
                        // A stretched image covers its area, so a background is only needed under
                        // alpha pixels.
                        if ((m_pixelFormat & (PixelFormat.Alpha | PixelFormat.PAlpha)) != 0)
                        {
                            FillBackground(g, screenRect, info.clrBack);
                        }

                        // The image is drawn over rect, and the clip cuts off any part outside
                        // screenRect. The clip is cleared afterwards so later drawing is not
                        // limited.
                        Region clip = new Region(screenRect);
                        
                        g.Clip = clip;
                        g.DrawImage(m_img, rect);
                        clip.Dispose();
                        g.Clip = null;
                    }
                    break;

                case ImageMode.NonScaled:

                    // The unscaled image may not cover the whole area, so the background is always
                    // filled first.
                    FillBackground(g, screenRect, info.clrBack);

                    // Picks the part of the image after the offset that fits in screenRect, and
                    // draws it at screenRect's corner.
                    rc = Normalize(size, info.ptOffset, screenRect, screenRect.X, screenRect.Y);
                    g.DrawImage(m_img, screenRect.X, screenRect.Y, rc);
                    break;

                // Tiles start at screenRect's corner. The offset modulo the image size decides how
                // much of the first row and column is cut off.
                case ImageMode.Tile:
                    {
                        if ((m_pixelFormat & (PixelFormat.Alpha | PixelFormat.PAlpha)) != 0)
                        {
                            FillBackground(g, screenRect, info.clrBack);
                        }

                        // normalize the offset
                        rc.Y = info.ptOffset.Y % size.Height;

                        int y = screenRect.Top;
                        while (y < screenRect.Bottom)
                        {
                            // Example: for a 100x50 image with offset (130, 20) in a 250x60 area,
                            // the first row starts 20 pixels into the image and is 30 high. Its
                            // tiles are 70, 100 and a clipped 80 wide. The next row is full
                            // height, clipped to 30.
                            rc.X = info.ptOffset.X % size.Width;
                            rc.Height = size.Height - rc.Y;
                            if (y + rc.Height > screenRect.Bottom)
                            {
                                rc.Height = screenRect.Bottom - y;
                            }

                            int x = screenRect.Left;
                            while (x < screenRect.Right)
                            {
                                rc.Width = size.Width - rc.X;
                                if (x + rc.Width > screenRect.Right)
                                {
                                    rc.Width = screenRect.Right - x;
                                }
                                g.DrawImage(m_img, x, y, rc);
                                // Only the first tile in a row starts partway into the image.
                                rc.X = 0;
                                x += rc.Width;
                            }

                            rc.Y = 0;
                            y += rc.Height;
                        }
                    }
                    break;

                case ImageMode.Center:
                    {
                        FillBackground(g, screenRect, info.clrBack);

                        // Centers the image in rect, not in screenRect. Example: a 50x40 image in
                        // (0, 0, 200, 100) lands at (75, 30).
                        int cw = rect.X + (rect.Width - size.Width) / 2;
                        int ch = rect.Y + (rect.Height - size.Height) / 2;
                        rc = new Rectangle(0, 0, size.Width, size.Height);

                        if (cw + rc.Width > screenRect.Right)
                        {
                            rc.Width = screenRect.Right - cw;
                        }

                        if (ch + rc.Height > screenRect.Bottom)
                        {
                            rc.Height = screenRect.Bottom - ch;
                        }

                        // When the image starts left of screenRect, the source is shifted instead.
                        // Example: a 300-wide image centered in a 200-wide area starts at -50, so
                        // the source becomes x 50, width 200, drawn at screenRect.X.
                        if (cw < screenRect.X)
                        {
                            rc.Width -= screenRect.X - cw;
                            rc.X = screenRect.X - cw;
                            cw = screenRect.X;
                        }

                        if (ch < screenRect.Y)
                        {
                            rc.Height -= screenRect.Y - ch;
                            rc.Y = screenRect.Y - ch;
                            ch = screenRect.Y;
                        }

                        // This case is also reached from Metafile mode for images that are not
                        // metafiles. Those take the second branch.
                        if (m_mode == ImageMode.Center)
                        {
                            g.DrawImage(m_img, cw, ch, rc);
                        }
                        else
                        {
                            FillBackground(g, screenRect, info.clrBack);
                            ImageAttributes imgAttrs = new ImageAttributes();
                            ColorMatrix mat = new ColorMatrix();
                            // Matrix33 scales alpha, so the image is drawn at 40% opacity. The
                            // ImageAttributes overload needs the raw Graphics.
                            mat.Matrix33 = .4F;

                            imgAttrs.SetColorMatrix(mat, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                            g.Graphics.DrawImage(m_img, new Rectangle(cw, ch, rc.Width, rc.Height), 0, 0, rc.Width, rc.Height, GraphicsUnit.Pixel, imgAttrs);
                            imgAttrs.Dispose();
                        }
                    }
                    break;

                // Metafile images are stretched. Any other image is centered and drawn faded by
                // the Center case.
                case ImageMode.Metafile: 
                { 
                    if (m_img is Metafile)
                    {
                        goto case ImageMode.Stretch;
                    }
                    goto case ImageMode.Center;
                }
            }

            // Returned for every mode once an image exists, including modes that match no case.
            return AdornmentFlags.Painted;
        }

        /// <summary>
        /// Fixed value; the setter ignores input.
        /// </summary>
        [
        DefaultValue("ChartFX.Borders"),
        EditorBrowsable(EditorBrowsableState.Never), 
        Browsable(false)
        ]
        public string AssemblyName
        {
            get
            {
                return "ChartFX.Borders";
            }

            set
            {
                // NOP
            }
        }

        [
        NotifyParentProperty(true),
        SfxDescription("ImageBackground.Mode"),
        DefaultValue(ImageMode.Stretch)
        ]
        public ImageMode Mode
        {
            get
            {
                return m_mode;
            }

            set
            {
                m_mode = value;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        /// <summary>
        /// The setter caches the new image's pixel format and requests a repaint.
        /// </summary>
        [
        DefaultValue((string)null),
        NotifyParentProperty(true),
        SfxDescription("ImageBackground.Image")
        ]
        public Image Image
        {
            get
            {
                return m_img;
            }

            set
            {
                m_img = value;
                m_pixelFormat = (m_img == null) ? PixelFormat.Undefined : m_img.PixelFormat;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        [
        SfxDescription("ImageBackground.BackColor"),
        NotifyParentProperty(true)
        ]
        public Color BackColor
        {
            get
            {
                return m_backColor;
            }

            set
            {
                m_backColor = value;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        /// <summary>
        /// BackColor is written only when one has been set.
        /// </summary>
        [
        EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public bool ShouldSerializeBackColor()
        {
            return m_backColor.IsEmpty == false;
        }

        AdornmentFlags IAdornment.Flags
        {
            get
            {
                return AdornmentFlags.None;
            }
        }

        /// <summary>
        /// Records the layout area that Draw uses to position the image.
        /// </summary>
        void IAdornment.RecalcLayout(AdornmentItem item, ref Rectangle rc, ref Rectangle rect, int layoutHint)
        {
            m_areaTo = rect;
        }

        /// <summary>
        /// This adornment adds no inset to the data area.
        /// </summary>
        void IAdornment.GetInternalOffset(IAdornment adornment, InternalBorder internalBorder, out int top, out int bottom)
        {
            // Default. calcs the offset of the data area from each border.
            top = bottom = 0;
        }

        IAdornmentHost IAdornment.Host
        {
            get
            {
                return m_host;
            }
            set
            {
                m_host = value;
            }
        }

        /// <summary>
        /// Disposes the assigned image, including one passed to a constructor, so the adornment
        /// owns it from then on.
        /// </summary>
        void System.IDisposable.Dispose()
        {
            if (m_img != null)
            {
                m_img.Dispose();
            }
        }

        /// <summary>
        /// Always reports Transparent, and assignments are ignored.
        /// </summary>
        Color IAdornment.Color
        {
            get
            {
                return Color.Transparent;
            }
            set
            {
            }
        }

        /// <summary>
        /// Returns the source rectangle from the offset to the image's end, trimmed so that drawing
        /// at (x, y) stays inside clip. Example: a 100x80 image, offset (30, 10) and a 50x200 clip
        /// at (0, 0) give (30, 10, 50, 70). An offset at or beyond the image size returns Empty.
        /// </summary>
        private Rectangle Normalize(Size size, Point ptOffset, Rectangle clip, int x, int y)
        {
            Rectangle r = new Rectangle(ptOffset.X, ptOffset.Y, size.Width - ptOffset.X, size.Height - ptOffset.Y);

            if (r.Width <= 0 || r.Height <= 0)
            {
                return Rectangle.Empty;
            }

            if (x + r.Width > clip.Right)
            {
                r.Width = clip.Right - x;
            }

            if (y + r.Height > clip.Bottom)
            {
                r.Height = clip.Bottom - y;
            }
            return r;
        }

        /// <summary>
        /// Uses BackColor when set, otherwise the color from the paint info.
        /// </summary>
        private void FillBackground(IGraphicsEx g, Rectangle r, Color clrExt)
        {
            Color c = (m_backColor.IsEmpty == false) ? m_backColor : clrExt;

            Brush b = new SolidBrush(c);
            g.FillRectangle(b, r);
            b.Dispose();
        }
    }
}
