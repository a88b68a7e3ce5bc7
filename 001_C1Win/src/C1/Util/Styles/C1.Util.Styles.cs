using System;

namespace C1.Util.Styles
{
    #region * Enumerations
    /// <summary>
    /// Horizontal alignment.
    /// </summary>
    public enum AlignHorzEnum
    {
        /// <summary>
        /// Default alignment.
        /// </summary>
        General,
        /// <summary>
        /// Near the origin.
        /// </summary>
        Near,
        /// <summary>
        /// Centered.
        /// </summary>
        Center,
        /// <summary>
        /// Far from the origin.
        /// </summary>
        Far,
        /// <summary>
        /// Justified.
        /// </summary>
        Justify
    }

    /// <summary>
    /// Image alignment.
    /// </summary>
    public enum AlignImageEnum
    {
        /// <summary>
        /// Image is not displayed.
        /// </summary>
        Hide,
        /// <summary>
        /// Aligned with the left edge.
        /// </summary>
        Left,
        /// <summary>
        /// Aligned with the right edge.
        /// </summary>
        Right,
        /// <summary>
        /// Aligned with the top edge.
        /// </summary>
        Top,
        /// <summary>
        /// Aligned with the bottom edge.
        /// </summary>
        Bottom,
        /// <summary>
        /// Centered.
        /// </summary>
        Center,
        /// <summary>
        /// Scaled to fit.
        /// </summary>
        Scale,
        /// <summary>
        /// Stretched to fit.
        /// </summary>
        Stretch,
        /// <summary>
        /// Tiled.
        /// </summary>
        Tile
    }

    /// <summary>
    /// Vertical alignment.
    /// </summary>
    public enum AlignVertEnum
    {
        /// <summary>
        /// Aligned to the top.
        /// </summary>
        Top,
        /// <summary>
        /// Aligned to the center.
        /// </summary>
        Center,
        /// <summary>
        /// Aligned to the bottom.
        /// </summary>
        Bottom
    }

    /// <summary>
    /// Gradient style.
    /// </summary>
    public enum GradientStyleEnum
    {
        /// <summary>
        /// No gradient.
        /// </summary>
        None,
        /// <summary>
        /// Horizontal gradient.
        /// </summary>
        Horizontal,
        /// <summary>
        /// Horizontal gradient centered.
        /// </summary>
        HorizontalCenter,
        /// <summary>
        /// Vertical gradient.
        /// </summary>
        Vertical,
        /// <summary>
        /// Vertical gradient centered.
        /// </summary>
        VerticalCenter,
        /// <summary>
        /// Diagonal gradient.
        /// </summary>
        Diagonal,
        /// <summary>
        /// Diagonal gradient centered.
        /// </summary>
        DiagonalCenter,
        /// <summary>
        /// Back diagonal gradient.
        /// </summary>
        DiagonalBack,
        /// <summary>
        /// Back diagonal gradient centered.
        /// </summary>
        DiagonalBackCenter,
        /// <summary>
        /// Radial gradient.
        /// </summary>
        Radial,
        /// <summary>
        /// Gradient from the center.
        /// </summary>
        FromCenter
    }

    /// <summary>
    /// Rotation (clockwise).
    /// </summary>
    public enum RotationEnum
    {
        /// <summary>
        /// No rotation.
        /// </summary>
        Rotate0,
        /// <summary>
        /// 90 degrees.
        /// </summary>
        Rotate90,
        /// <summary>
        /// 180 degrees.
        /// </summary>
        Rotate180,
        /// <summary>
        /// 270 degrees.
        /// </summary>
        Rotate270
    }

    /// <summary>
    /// Attributes of a style.
    /// </summary>
    public enum StyleAttributesEnum
    {
        /// <summary>
        /// The members of this enum have implicit values counting from 0, so BackColor is 0 and
        /// HatchStyle is 16. Inserting a member renumbers every member after it, which breaks any
        /// stored numeric values.
        /// </summary>
        BackColor,
        /// <summary>
        /// Text or foreground color.
        /// </summary>
        ForeColor,
        /// <summary>
        /// Whether the background is painted.
        /// </summary>
        Opaque,
        /// <summary>
        /// Font attribute.
        /// </summary>
        Font,
        /// <summary>
        /// Text trimming.
        /// </summary>
        Trimming,
        /// <summary>
        /// Text wrapping.
        /// </summary>
        Wrap,
        /// <summary>
        /// Outer margins.
        /// </summary>
        Margins,
        /// <summary>
        /// Inner padding.
        /// </summary>
        Padding,
        /// <summary>
        /// Border attribute.
        /// </summary>
        Border,
        /// <summary>
        /// Horizontal alignment.
        /// </summary>
        AlignHorz,
        /// <summary>
        /// Vertical alignment.
        /// </summary>
        AlignVert,
        /// <summary>
        /// Image alignment.
        /// </summary>
        AlignImage,
        /// <summary>
        /// Spacing attribute.
        /// </summary>
        Spacing,
        /// <summary>
        /// Rotation attribute.
        /// </summary>
        Rotation,
        /// <summary>
        /// Second color, used by gradients.
        /// </summary>
        BackColor2,
        /// <summary>
        /// Gradient style.
        /// </summary>
        GradientStyle,
        /// <summary>
        /// Hatch style.
        /// </summary>
        HatchStyle
    }
    #endregion

    #region * Delegates
    /// <summary>
    /// Delegate for style events
    /// </summary>
    public delegate void StyleEventHandler(object sender, StyleEventArgs e);
    #endregion
}

namespace C1.Util.Styles.Borders
{
    /// <summary>
    /// Border styles.
    /// </summary>
    public enum BorderStyleEnum
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        NotSet,
        /// <summary>
        /// No border.
        /// </summary>
        None,
        /// <summary>
        /// Invisible border.
        /// </summary>
        Empty,
        /// <summary>
        /// Solid line.
        /// </summary>
        Solid,
        /// <summary>
        /// Raised border.
        /// </summary>
        Raised,
        /// <summary>
        /// Inset border.
        /// </summary>
        Inset,
        /// <summary>
        /// Rounded raised border.
        /// </summary>
        RaisedBevel,
        /// <summary>
        /// Rounded inset border.
        /// </summary>
        InsetBevel,
        /// <summary>
        /// Grooved border.
        /// </summary>
        Groove,
        /// <summary>
        /// Fillet border.
        /// </summary>
        Fillet,
        /// <summary>
        /// Double border.
        /// </summary>
        Double,
        /// <summary>
        /// Dashed line.
        /// </summary>
        Dashed
    }
}
