/*
 * Paints a rectangle with a GDI+ gradient built from an ordered list of colors and serves as a
 * background adornment for the chart control. The host calls RecalcLayout to record the layout
 * area and then IAdornment.Draw. Draw builds a linear, angled or radial brush over that area, can
 * apply a factor blend or a multi-color blend, and fills the paint rectangle. The public Draw
 * overload routes a plain Graphics through the same path. The first and last colors in the
 * ColorCollection act as the start and end colors, and when they are empty Draw falls back to
 * ambient frame colors or to white and black. Property setters notify the host so it can repaint,
 * and Serialize saves and restores the same state through the persistence store.
 */
using System;
using System.ComponentModel; 
using System.Drawing;
using System.Drawing.Drawing2D; 
using System.Collections;

using SysaVo.ChartFX.Base;
using SysaVo.ChartFX.Borders.Design; 

namespace SysaVo.ChartFX.Borders
{
	/// <summary>
	/// Provides an adornment that fills its owner with a gradient. 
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
	/// <seealso cref="ImageBackground"/>
	[TypeConverter(typeof( InstanceDescriptorConverter))]
    public class GradientBackground : MarshalByRefObject, IAdornment, IDisposable, IPersistable, IBackAdornment
    {
        /// <summary>
        /// Ordered gradient colors. Entry 0 is the start color, and the last entry is the end color
        /// only when there are at least two entries. When Position has the same count, every entry
        /// feeds a ColorBlend.
        /// </summary>
        private ColorCollection m_Color;
        /// <summary>
        /// Stays null until the Position property is first read or Serialize loads it, and Draw
        /// treats null as "no blend".
        /// </summary>
        private FloatCollection m_Position;
        /// <summary>
        /// Like m_Position, this stays null until it is read or loaded. When it is non-null, Draw
        /// chooses the Blend branch over the ColorBlend branch.
        /// </summary>
        private FloatCollection m_Factor;
        /// <summary>
        /// Layout area stored by RecalcLayout. While it is empty, Draw uses the rectangle passed to
        /// it instead.
        /// </summary>
        private Rectangle m_areaTo;
        /// <summary>
        /// Host that receives OnAdornmentDirty when a public property changes. Null until
        /// IAdornment.Host is assigned.
        /// </summary>
        private IAdornmentHost m_host;
        private GradientType m_type;
        /// <summary>
        /// Gradient angle in degrees. Only the Angled type reads it.
        /// </summary>
        private float m_angle;

        /// <summary>
        /// Starts with no colors, so until colors are set Draw resolves both ends from ambient
        /// colors or from white and black.
        /// </summary>
        public GradientBackground() : this(GradientType.Horizontal)
        {
        }

        public GradientBackground(GradientType type)
        {
            m_Color = new ColorCollection();
            m_type = type;
            m_angle = 45;
        }

        /// <summary>
        /// One method handles both directions. The store calls read or write Type, Angle, Position
        /// and Factor in place, while bSaving chooses how the color list is walked. Colors are kept
        /// as a count plus one key per index ("Color0", "Color1", ...), with the index formatted in
        /// the store's culture.
        /// </summary>
        void IPersistable.Serialize(bool bSaving, IPersistBase pstore)
        {
            m_type = (GradientType)pstore.Serialize("Type", m_type, GradientType.Horizontal);
            pstore.Serialize("Angle", ref m_angle, 45f);

            System.Globalization.CultureInfo info = pstore.Culture;
            Color value = System.Drawing.Color.Empty;

            if (bSaving)
            {
                int count = m_Color.Count;
                int i;
                pstore.Serialize("ColorCount", ref count, 0);
                for (i = 0; i < count; ++i)
                {
                    value = m_Color[i];
                    pstore.Serialize("Color" + i.ToString(info), ref value, System.Drawing.Color.Empty);
                }
            }
            else
            {
                int count = 0;
                int i;
                pstore.Serialize("ColorCount", ref count, 0);
                // Clearing first means a loaded list never keeps entries from before.
                m_Color.Clear();
                for (i = 0; i < count; ++i)
                {
                    pstore.Serialize("Color" + i.ToString(info), ref value, System.Drawing.Color.Empty);
                    // The indexer grows the list as needed, so entry i lands at position i even
                    // though the list was just cleared.
                    m_Color[i] = value;
                }
            }

            // Position and Factor are persisted as whole objects, and the result is assigned back
            // so that loading can replace them.
            m_Position = (FloatCollection)pstore.Serialize("Position", m_Position, (string)null, ObjFlags.DeleteValue);
            m_Factor = (FloatCollection)pstore.Serialize("Factor", m_Factor, (string)null, ObjFlags.DeleteValue);
        }

        /// <summary>
        /// ArrayList-backed color list that reads past its end as Color.Empty and grows on write.
        /// Callers can set any index without adding entries first.
        /// </summary>
        public class ColorCollection : ICollection
        {
            /// <summary>
            /// Kept in step with the adornment's host by the IAdornment.Host setter.
            /// </summary>
            internal IAdornmentHost adornmentHost;
            internal ArrayList items;

            public ColorCollection()
            {
                items = new ArrayList();
            }

            /// <summary>
            /// Example: on an empty list, this[2] = Red gives [Empty, Empty, Red]. Reading this[5]
            /// afterwards returns Empty and does not grow the list.
            /// </summary>
            public Color this[int index]
            {
                get
                {
                    if (index < items.Count)
                    {
                        return (Color)items[index];
                    }
                    else
                    {
                        return System.Drawing.Color.Empty;
                    }
                }

                set
                {
                    for (int i = items.Count; i <= index; i++)
                    {
                        items.Add(System.Drawing.Color.Empty);
                    }
                    items[index] = value;
                }
            }

            /// <summary>
            /// First entry. Setting it on an empty list adds one entry rather than indexing.
            /// </summary>
            internal Color StartColor
            {
                get
                {
                    if (items.Count > 0)
                    {
                        return (Color)items[0];
                    }
                    else
                    {
                        return System.Drawing.Color.Empty;
                    }
                }

                set
                {
                    if (items.Count > 0)
                    {
                        items[0] = value;
                    }
                    else
                    {
                        items.Add(value);
                    }
                }
            }

            /// <summary>
            /// The getter needs at least two entries, so a lone color counts only as the start and
            /// the end reads Empty. The setter writes index 1 when there are 0 or 1 entries: []
            /// becomes [Empty, value] and [Red] becomes [Red, value]. Otherwise it replaces the
            /// last entry and leaves any middle colors alone.
            /// </summary>
            internal Color EndColor
            {
                get
                {
                    int count = items.Count;
                    if (count > 1)
                    {
                        return (Color)items[count - 1];
                    }
                    else
                    {
                        return System.Drawing.Color.Empty;
                    }
                }

                set
                {
                    int count = items.Count;

                    if (count > 1)
                    {
                        items[count - 1] = value;
                    }
                    else
                    {
                        this[1] = value;
                    }
                }
            }

            /// <summary>
            /// Typed copy of every entry, used for ColorBlend.Colors.
            /// </summary>
            internal Color[] ColorArray
            {
                get
                {
                    return (Color[])items.ToArray(typeof(Color));
                }
            }

            public void Clear()
            {
                items.Clear();
            }

            public void Add(Color value)
            {
                items.Add(value);
            }

            // ICollection implementation ...

            void ICollection.CopyTo(System.Array dst, int index)
            {
                items.CopyTo(dst, index);
            }

            public int Count
            {
                get
                {
                    return items.Count;
                }
            }

            bool ICollection.IsSynchronized
            {
                get
                {
                    return items.IsSynchronized;
                }
            }

            object ICollection.SyncRoot
            {
                get
                {
                    return items.SyncRoot;
                }
            }

            // IEnumerable implementation ...
            IEnumerator IEnumerable.GetEnumerator()
            {
                return items.GetEnumerator();
            }

            public void CopyTo(Color[] array, int index)
            {
                items.CopyTo(array, index);
            }
        }

        /// <summary>
        /// Same grow-on-write list as ColorCollection, but for floats. It pads with 0f and reads
        /// past its end as 0.
        /// </summary>
        public class FloatCollection : ICollection
        {
            internal ArrayList items;

            public FloatCollection()
            {
                items = new ArrayList();
            }

            public float this[int index]
            {
                get
                {
                    if (index < items.Count)
                    {
                        return (float)items[index];
                    }
                    else
                    {
                        return 0;
                    }
                }

                set
                {
                    for (int i = items.Count; i <= index; i++)
                    {
                        items.Add(0f);
                    }
                    items[index] = value;
                }
            }

            public void Clear()
            {
                items.Clear();
            }

            public void Add(float value)
            {
                items.Add(value);
            }

            /// <summary>
            /// Typed copy handed to Blend.Factors and Blend.Positions and to ColorBlend.Positions.
            /// </summary>
            internal float[] Values
            {
                get
                {
                    return (float[])items.ToArray(typeof(float));
                }
            }

            // ICollection implementation ...

            void ICollection.CopyTo(System.Array dst, int index)
            {
                items.CopyTo(dst, index);
            }

            public int Count
            {
                get
                {
                    return items.Count;
                }
            }

            bool ICollection.IsSynchronized
            {
                get
                {
                    return items.IsSynchronized;
                }
            }

            object ICollection.SyncRoot
            {
                get
                {
                    return items.SyncRoot;
                }
            }

            // IEnumerable implementation ...
            IEnumerator IEnumerable.GetEnumerator()
            {
                return items.GetEnumerator();
            }

            public void CopyTo(float[] array, int index)
            {
                items.CopyTo(array, index);
            }
        }

        /// <summary>
        /// Paints onto a plain Graphics by wrapping it and calling the interface Draw for the whole
        /// adornment, with clrExternal passed through in the AdornmentInfo.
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
            // Detaches the caller's Graphics from the wrapper once drawing is done. The caller
            // still owns g.
            gx.Graphics = null;
        }

        /// <summary>
        /// The brush geometry comes from the layout area (or rc), while the fill always covers rc.
        /// When rc is a slice of a larger area, the gradient therefore keeps its full extent and
        /// only the matching part shows.
        /// </summary>
        AdornmentFlags IAdornment.Draw(AdornmentItem item, IGraphicsEx g, ref  Rectangle rc, ref AdornmentInfo info, ref PaintInfo pinfo)
        {
            Rectangle rect;

            // Extract the area to paint as a rectangle.
            if (m_areaTo.IsEmpty)
            {
                rect = rc;
            }
            else
            {
                rect = m_areaTo;
            }

            // Without the Negative flag, the area is shifted back by the paint offset. With
            // Negative set but Entire clear, the brush spans rc itself. With both flags set, the
            // area is used unshifted.
            if ((pinfo.paintBar & PaintBarFlags.Negative) == 0)
            {
                rect.Offset(-info.ptOffset.X, -info.ptOffset.Y);
            }
            else if ((pinfo.paintBar & PaintBarFlags.Entire) == 0)
            {
                rect = rc;
            }

            // The concrete brush types are kept apart because Blend and InterpolationColors are
            // set on them separately. brush is the one that actually fills.
            LinearGradientBrush linebrush = null;
            PathGradientBrush pathbrush = null;
            Brush brush = null;

            Color colorFrom = m_Color.StartColor;
            Color colorTo = m_Color.EndColor;

            IAdornmentHost host = pinfo.adornmentInfo.host;
            IFrameAmbient ambient = (host != null) ? host.FrameAmbient : null;

            // Empty ends fall back to the ambient Background and Border colors. Without a host
            // they fall back to white and black, so a single set color fades into black.
            if (colorFrom.IsEmpty)
            {
                colorFrom = (ambient != null) ? ambient.GetElementColor(ElementColor.Background, colorFrom) : System.Drawing.Color.White;
            }

            if (colorTo.IsEmpty)
            {
                colorTo = (ambient != null) ? ambient.GetElementColor(ElementColor.Border, colorTo) : System.Drawing.Color.Black;
            }

            // This range test depends on the declared order of GradientType. Inside it, the switch
            // maps the type to the matching LinearGradientMode and keeps Horizontal for anything
            // it does not list.
            if (m_type >= GradientType.Horizontal && m_type <= GradientType.ForwardDiagonal)
            {
                LinearGradientMode mode = LinearGradientMode.Horizontal;

                switch (m_type)
                {
                    case GradientType.Horizontal:
                        mode = LinearGradientMode.Horizontal;
                        break;

                    case GradientType.Vertical:
                        mode = LinearGradientMode.Vertical;
                        break;

                    case GradientType.ForwardDiagonal:
                        mode = LinearGradientMode.ForwardDiagonal;
                        break;

                    case GradientType.BackwardDiagonal:
                        mode = LinearGradientMode.BackwardDiagonal;
                        break;
                }

                linebrush = new LinearGradientBrush(rect, colorFrom, colorTo, mode);
                brush = linebrush;
            }
            else if (m_type == GradientType.Angled)
            {
                // The angle is in degrees, measured clockwise from the x axis. true makes the
                // angle scale with the rectangle's aspect ratio.
                linebrush = new LinearGradientBrush(rect, colorFrom, colorTo, m_angle, true);
                brush = linebrush;
            }
            else if (m_type == GradientType.Radial)
            {
                // The ellipse is inscribed in the area. Its edge takes the start color and its
                // center the end color, so the gradient runs from the outside inward.
                GraphicsPath path = new GraphicsPath();
                path.AddEllipse(rect);
                pathbrush = new PathGradientBrush(path);
                brush = pathbrush;
                pathbrush.SurroundColors = new Color[1] { colorFrom };
                pathbrush.CenterColor = colorTo;
                // The path is only needed to build the brush and is released right after.
                path.Dispose();
            }


            if (brush != null)
            {
                // When both Position and Factor are present with equal counts, a Blend sets the
                // intensity at each position. When Factor is null and Position matches the color
                // count, a ColorBlend uses every color: for example Red, White, Blue at 0, 0.5, 1.
                // When the counts differ, no blend is applied and the two end colors are used.
                if (m_Position != null)
                {
                    int count = m_Position.Count;

                    if (m_Factor != null)
                    {
                        if (count == m_Factor.Count)
                        {
                            Blend blend = new Blend(count);
                            blend.Factors = m_Factor.Values;
                            blend.Positions = m_Position.Values;
                            if (linebrush != null)
                            {
                                linebrush.Blend = blend;
                            }
                            else
                            {
                                pathbrush.Blend = blend;
                            }
                        }
                    }
                    else if (count == m_Color.Count)
                    {
                        ColorBlend cblend = new ColorBlend(count);
                        cblend.Colors = m_Color.ColorArray;
                        cblend.Positions = m_Position.Values;
                        if (linebrush != null)
                        {
                            linebrush.InterpolationColors = cblend;
                        }
                        else
                        {
                            pathbrush.InterpolationColors = cblend;
                        }
                    }
                }

                // Outside its ellipse a path brush paints nothing, so the corners of rc are first
                // filled with the raw start color.
                if (pathbrush != null)
                {
                    SolidBrush solidBrush = new SolidBrush(m_Color.StartColor);

                    g.FillRectangle(solidBrush, rc);
                    solidBrush.Dispose();
                }

                // Always fills rc rather than the brush area, and the brush is disposed right
                // after use.
                g.FillRectangle(brush, rc);
                brush.Dispose();
            }

            // Returned on every path, including a type that produced no brush and painted nothing.
            return AdornmentFlags.Painted;
        }

        /// <summary>
        /// Fixed value; the setter ignores input, and ShouldSerializeAssemblyName keeps designers
        /// from writing it.
        /// </summary>
        [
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

        /// <summary>
        /// Reads and writes entry 0 of the color list, then asks the host to repaint.
        /// </summary>
        [
        SfxDescription("GradientBackground.ColorFrom"),
        NotifyParentProperty(true)
        ]
        public Color ColorFrom
        {
            get
            {
                return m_Color.StartColor;
            }

            set
            {
                m_Color.StartColor = value;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        /// <summary>
        /// Follows the EndColor rule: with fewer than two colors it reads Empty, and setting it
        /// grows the list to two entries.
        /// </summary>
        [
        NotifyParentProperty(true),
        SfxDescription("GradientBackground.ColorTo")
        ]
        public Color ColorTo
        {
            get
            {
                return m_Color.EndColor;
            }

            set
            {
                m_Color.EndColor = value;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        /// <summary>
        /// Exposes the live list. Edits made through it do not call OnAdornmentDirty.
        /// </summary>
        [
        Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public ColorCollection Color
        {
            get
            {
                return m_Color;
            }
        }

        /// <summary>
        /// Created on first read, so reading it is enough to make Draw see a non-null position
        /// list.
        /// </summary>
        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public FloatCollection Position
        {
            get
            {
                if (m_Position == null)
                {
                    m_Position = new FloatCollection();
                }
                return m_Position;
            }
        }

        /// <summary>
        /// Reading it creates an empty list, after which Draw takes the Factor branch. If Position
        /// then has entries and Factor has none, the counts differ and neither Blend nor ColorBlend
        /// is applied.
        /// </summary>
        [
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public FloatCollection Factor
        {
            get
            {
                if (m_Factor == null)
                {
                    m_Factor = new FloatCollection();
                }
                return m_Factor;
            }
        }

        /// <summary>
        /// Degrees for the Angled type. Changing it triggers a repaint even when another type is
        /// active.
        /// </summary>
        [
        SfxDescription("GradientBackground.Angle"),
        NotifyParentProperty(true),
        DefaultValue(45f)
        ]
        public float Angle
        {
            get
            {
                return m_angle;
            }

            set
            {
                m_angle = value;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        [
        DefaultValue(GradientType.Horizontal),
        NotifyParentProperty(true),
        SfxDescription("GradientBackground.Type")
        ]
        public GradientType Type
        {
            get
            {
                return m_type;
            }

            set
            {
                m_type = value;

                if (m_host != null)
                {
                    m_host.OnAdornmentDirty(false, false);
                }
            }
        }

        /// <summary>
        /// Reports no special flags to the host.
        /// </summary>
        AdornmentFlags IAdornment.Flags
        {
            get
            {
                return AdornmentFlags.None;
            }
        }

        /// <summary>
        /// Records the layout area that Draw uses as the gradient's extent.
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

        /// <summary>
        /// The setter also hands the host to the color list.
        /// </summary>
        IAdornmentHost IAdornment.Host
        {
            get
            {
                return m_host;
            }
            set
            {
                m_host = value;
                m_Color.adornmentHost = value;
            }
        }

        /// <summary>
        /// Maps to the start color. Unlike ColorFrom, this setter does not notify the host.
        /// </summary>
        Color IAdornment.Color
        {
            get
            {
                return m_Color.StartColor;
            }
            set
            {
                m_Color.StartColor = value;
            }
        }

        /// <summary>
        /// Writes ColorFrom only when a first color exists and is not Empty.
        /// </summary>
        [
        EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public bool ShouldSerializeColorFrom()
        {
            int count = m_Color.Count;

            if (count == 0)
            {
                return false;
            }

            return m_Color[0].IsEmpty == false;
        }

        /// <summary>
        /// Mirrors the EndColor getter: it needs at least two colors and a non-empty last entry.
        /// </summary>
        [
        EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public bool ShouldSerializeColorTo()
        {
            int count = m_Color.Count;

            if (count <= 1)
            {
                return false;
            }

            return m_Color[count - 1].IsEmpty == false;
        }

        [
        EditorBrowsableAttribute(EditorBrowsableState.Never)
        ]
        public bool ShouldSerializeAssemblyName()
        {
            return false;
        }

        /// <summary>
        /// Brushes and paths are created and disposed within each Draw call, so nothing is held
        /// here.
        /// </summary>
        void IDisposable.Dispose()
        {
        }
    }
}
