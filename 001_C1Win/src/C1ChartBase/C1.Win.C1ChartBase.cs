using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.ComponentModel.Design;
using System.Xml.Serialization;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms.Design;
using System.Security.Cryptography;
using System.Resources;

namespace C1.Win.C1ChartBase
{
    #region * Enumerations
    //-------------------------------------------------------------------------
    // News about enumeration defined in C1.Win.C1Chart namespace
    //-------------------------------------------------------------------------
    /// <summary>
    /// Border styles.
    /// </summary>
    public enum BorderStyleEnum
    {
        /// <summary>
        /// Border style has not been specified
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
        /// Solid single-pixel line.
        /// </summary>
        Solid,
        /// <summary>
        /// Raised border (pseudo-3D).
        /// </summary>
        Raised,
        /// <summary>
        /// Inset border (pseudo-3D).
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
        /// Not supported.
        /// </summary>
        Fillet,
        /// <summary>
        /// Double reedge border.
        /// </summary>
        Double,
        /// <summary>
        /// Single-pixel dashed line.
        /// </summary>
        Dashed
    }
    /// <summary>
    /// Comparison method to apply to series for prinicpal direction of grouping bars
    /// </summary>
    public enum CompassEnum
    {
        /// <summary>
        /// Group vertically for smaller values above smaller values below
        /// </summary>
        North,
        /// <summary>
        /// Group vertically for larger values above smaller values below
        /// </summary>
        South,
        /// <summary>
        /// Group horizontally for smaller values to right of smaller values to left
        /// </summary>
        East,
        /// <summary>
        /// Group horizontally for larger values to right of smaller values to left
        /// </summary>
        West
    }
    /// <summary>
    /// Dash style used for drawing lines.
    /// </summary>
    public enum DashStyle
    {
        /// <summary>
        /// Solid line.
        /// </summary>
        Solid,
        /// <summary>
        /// Dashed line.
        /// </summary>
        Dash,
        /// <summary>
        /// Dashed line.
        /// </summary>
        Dot,
        /// <summary>
        /// Alternating dashes and dots.
        /// </summary>
        DashDot,
        /// <summary>
        /// Dashes separated by two dots. (DashDotDot)
        /// </summary>
        DashDotDot
    }
    /// <summary>
    /// Symbol shape used in rendering X, Y, XY scatter charts.
    /// </summary>
    public enum SymbolShapeEnum
    {
        /// <summary>
        /// No symbol.
        /// </summary>
        None,
        /// <summary>
        /// Square symbol.
        /// </summary>
        Box,
        /// <summary>
        /// Round symbol.
        /// </summary>
        Dot,
        /// <summary>
        /// Triangular symbol.
        /// </summary>
        Tri,
        /// <summary>
        /// Diamond shaped symbol.
        /// </summary>
        Diamond,
        /// <summary>
        /// Inverted triangle symbol.
        /// </summary>
        InvertedTri,
        /// <summary>
        /// Six-pointed star symbol.
        /// </summary>
        Star,
        /// <summary>
        /// Vertical line.
        /// </summary>
        VerticalLine,
        /// <summary>
        /// Horizontal line.
        /// </summary>
        HorizontalLine,
        /// <summary>
        /// Cross symbol.
        /// </summary>
        Cross,
        /// <summary>
        /// Diagonal cross symbol.
        /// </summary>
        DiagCross,
        /// <summary>
        /// Circle symbol.
        /// </summary>
        Circle,
        /// <summary>
        /// Square symbol.
        /// </summary>
        Square,
        /// <summary>
        /// Outlined triangle.
        /// </summary>
        OpenTri,
        /// <summary>
        /// Outlined diamond.
        /// </summary>
        OpenDiamond,
        /// <summary>
        /// Outlined inverted triangle.
        /// </summary>
        OpenInvertedTri
    }
    /// <summary>
    /// Defines formats used to format values in axis labels and annotations.
    /// </summary>
    /// <remarks>
    /// Use <see cref="Annotation.Format"/> and <see cref="BaseScale.Format" /> 
    /// properties to format the appearance of the axis labels and annotations.
    /// You can also use your own format string, provided the strings look the same
    /// as one of those defined in the enumeration.
    /// </remarks>
    public enum AnnotationFormatEnum
    {
        /// <summary>
        /// Labels will be formatted using <see cref="AnnotationBase.FormatString"/>.
        /// </summary>
        NumericManual,
        /// <summary>
        /// Generates a string representing a currency value. Example: $1,452.65
        /// </summary>
        NumericCurrency,
        /// <summary>
        /// Generates a string representing a numeric value (fewer digits). Example: 1234.79
        /// </summary>
        NumericGeneral,
        /// <summary>
        /// Generates a string representing an exponential value. Example: 1.234795E+047
        /// </summary>
        NumericExponential,
        /// <summary>
        /// Generates a string representing a percentage value. Example: %123,456.00
        /// </summary>
        NumericPercentage,
        /// <summary>
        /// Generates a string representing a roundtrip value. Example: 3.4230000000000001E-005
        /// </summary>
        NumericRoundtrip,
        /// <summary>
        /// Generates a string representing a hexadecimal. Example: 4F4B
        /// </summary>
        NumericHexadecimal,
        /// <summary>
        /// Labels will be formatted using <see cref="AnnotationBase.FormatString"/>.
        /// </summary>
        DateManual,
        /// <summary>
        /// Generates a string representing a short date. Example: 8/21/2001
        /// </summary>
        DateShort,
        /// <summary>
        /// Generates a string representing a long date without time. Example: Tuesday, August 21, 2001
        /// </summary>
        DateLong,
        /// <summary>
        /// Generates a string representing a long date with short time. Example: Tuesday, August 21, 2001 9:14 PM
        /// </summary>
        DateFullShortTime,
        /// <summary>
        /// Generates a string representing a long date with time. Example: Tuesday, August 21, 2001 9:14:20 PM
        /// </summary>
        DateFull,
        /// <summary>
        /// Generates a string representing general short date with short time. Example: 8/21/2001 9:14 PM
        /// </summary>
        DateGeneralShortTime,
        /// <summary>
        /// Generates a string representing general date with time. Example: 8/21/2001 9:14:20 PM
        /// </summary>
        DateGeneral,
        /// <summary>
        /// Generates a string representing month and day. Example: August 21
        /// </summary>
        DateMonth,
        /// <summary>
        /// Generates a string representing RFC1123 date. Example: Tue, 21 Aug 2001 21:14:20 GMT
        /// </summary>
        DateRFC1123,
        /// <summary>
        /// Generates a string representing sortable date. Example: 2001-08-21T21:14:20
        /// </summary>
        DateSortable,
        /// <summary>
        /// Generates a string representing short time. Example: 9:14 PM
        /// </summary>
        DateShortTime,
        /// <summary>
        /// Generates a string representing long time. Example: 9:14:20 PM
        /// </summary>
        DateLongTime,
        /// <summary>
        /// Generates a string representing universal sortable date. Example: 2001-08-22 03:14:20Z
        /// </summary>
        DateUniversalSortable,
        /// <summary>
        /// Generates a string representing universal date. Example: Wednesday, August 22, 2001 3:14:20 AM
        /// </summary>
        DateUniversal,
        /// <summary>
        /// Generates a string representing year. Example: 2001
        /// </summary>
        DateYear
    }
    /// <summary>
    /// The type of serialization that is performed on a type.
    /// </summary>
    public enum TypeSerialization
    {
        /// <summary>
        /// System.Type instances are not serialized.
        /// Rather, in /<m>TypeEncoder</m>/ serializable member values are replaced by <see cref="IMemberTypeEncoder.TypeToString"/>
        /// function. For deserialization, /<m>TypeDecoder</m>/ invokes <see cref="IMemberTypeEncoder.StringToType"/> function
        /// to create member instances.
        /// </summary>
        None,
        /// <summary>
        /// A full type name, as specified by System.Type.FullName, is used.
        /// </summary>
        FullName,
        /// <summary>
        /// An assembly-qualified name, as specified by System.Type.AssemblyQualifiedName,
        /// is used. The compiler appends assembly information to the name.
        /// </summary>
        AssemblyQualifiedName,
        /// <summary>
        /// custom /<m>IMemberTypeEncoder</m>/ implementation is used during serialization of object graphs using XML serializer.
        /// </summary>
        Custom
    }
    /// <summary>
    /// Defines the legend orientation.
    /// </summary>
    internal enum LegendOrientationEnum
    {
        /// <summary>
        /// Orientation is determined automatically.
        /// </summary>
        Auto,
        /// <summary>
        /// Legend has vertical orientation.
        /// </summary>
        Vertical,
        /// <summary>
        /// Legend has horizontal orientation.
        /// </summary>
        Horizontal
    }
    /// <summary>
    /// Regions of the base chart.
    /// </summary>
    internal enum baseChartRegionEnum
    {
        /// <summary>
        /// No region.
        /// </summary>
        None,
        /// <summary>
        /// The control itself.
        /// </summary>
        Control,
        /// <summary>
        /// The header.
        /// </summary>
        Header,
        /// <summary>
        /// The footer.
        /// </summary>
        Footer,
        /// <summary>
        /// The legend.
        /// </summary>
        Legend,
        /// <summary>
        /// The chart area.
        /// </summary>
        ChartArea
    }
    //-------------------------------------------------------------------------
    // End of news about enumeration defined in C1.Win.C1Chart namespace
    //-------------------------------------------------------------------------
    #endregion

    #region * Delegates
    /// <summary>
    /// Defines the method that will handle <see cref="LongOpInProgress"/> event. 
    /// </summary>
    public delegate void LongOpInProgressHandler(object sender, LongOpInProgressArgs e);
    /// <summary>
    /// Defines the method that will handle ChartStyleEventHandler
    /// </summary>
    public delegate void baseChartStyleEventHandler(object sender, baseChartStyleEventArgs e);
    /// <summary>
    /// Defines the method that will handle ChartRectEventHandler
    /// </summary>
    public delegate void baseChartRectEventHandler(object sender, baseChartRectEventArgs e);
    #endregion

    #region * Interfaces
    /// <summary>
    /// Common contract for rectangular chart elements: placement, text, visibility, repainting and
    /// drawing. Location and Size are in control client coordinates, as Area uses them.
    /// </summary>
    public interface iChartRect
    {
        /// <summary>
        /// Position of the element's rectangle.
        /// </summary>
        Point Location { get; set; }
        /// <summary>
        /// Size of the element's rectangle.
        /// </summary>
        Size Size { get; set; }
        /// <summary>
        /// Text shown by the element.
        /// </summary>
        string Text { get; set; }
        /// <summary>
        /// Whether the element is shown.
        /// </summary>
        bool Visible { get; set; }
        /// <summary>
        /// Marks the whole element for repaint.
        /// </summary>
        void Invalidate();
        /// <summary>
        /// Marks only the given rectangle for repaint, so small changes need not redraw the whole
        /// element.
        /// </summary>
        void Invalidate(Rectangle r);
        /// <summary>
        /// Renders the element into the given rectangle on the supplied Graphics object.
        /// </summary>
        void Draw(Graphics g, Rectangle r);
    }

    /// <summary>
    /// Used to supply types to be serialized.
    /// </summary>
    public interface IMemberTypeEncoder
    {
        /// <summary>
        /// Returns a string whose value corresponds to the type of given C1EncodableMember member.
        /// </summary>
        /// <param name="member">The object to be serialized.</param>
        /// <returns></returns>
        string TypeToString(object member);
        /// <summary>
        /// In deserialization, provides a way to get type instance, given its string representation.
        /// </summary>
        /// <param name="memberType"></param>
        /// <returns></returns>
        Type StringToType(string memberType);
    }
    
    /// <summary>
    /// Interface to implement if one want to provide service in OnLongOpInProgress event.
    /// </summary>
    public interface IOnLongOpInProgressProvider
    {
        /// <summary>
        /// Invoked by <see cref="C1Chart"/>.<see cref="C1Chart.OnLongOpInProgress"/> method with CancelEventArgs parameter e.
        /// </summary>
        /// <param name="cancel"></param>
        void OnLongOpInProgress(out bool cancel);
        /// <summary>
        /// invoked by <see cref="C1Chart"/>.<see cref="C1Chart.OnLongOpInProgress"/> method with CancelEventArgs parameter e.
        /// </summary>
        void OnLongOpInProgress();
    }
    /// <summary>
    /// provides series count and labels info
    /// </summary>
    public interface IChartSeriesInfo
    {
        /// <summary>
        /// returns the number of series
        /// </summary>
        int Count { get; }
        /// <summary>
        /// returns an arraz containing the series labels will be listed in the order they were added.
        /// </summary>
        /// <returns></returns>
        string[] GetLabels();
        /// <summary>
        /// returns an array containing the series labels without duplications and an internal rect array for each series index
        /// </summary>
        /// <returns></returns>
        string[] GetLabelsUnique();
        /// <summary>
        /// sets the legend stripe rectangle area
        /// </summary>
        /// <param name="series"></param>
        /// <param name="rect"></param>
        void SetSeriesRect(int series, Rectangle rect);
    }
    #endregion
}
