using System;
using System.Xml.Serialization;
using System.Drawing;
using System.ComponentModel.Design.Serialization;
using System.Drawing.Drawing2D;
using C1.Util.Styles;
using System.Windows.Forms;
using System.Drawing.Design;
using System.ComponentModel.Design;

namespace C1.Win.C1Chart
{
    #region * Enumerations
    /// <summary>
    /// Determines how tick labels are drawn from an axis.
    /// </summary>
    public enum TickLabelsEnum
    {
        /// <summary>
        /// No tick labels are drawn for this axis.
        /// </summary>
        None,
        /// <summary>
        /// Tick labels are drawn on one, above or to the right side.
        /// </summary>
        High,
        /// <summary>
        /// Tick labels are drawn on one, below or to the left side.
        /// </summary>
        Low,
        /// <summary>
        /// Tick labels are drawn on both side of the axis, next to tickmarks.
        /// </summary>
        NextToAxis
    }

    /// <summary>
    /// Defines the legend orientation.
    /// </summary>
    public enum LegendOrientationEnum
    {
        /// <summary>
        /// Determines legend orientation based on chart area size and legend
        /// position. Aspect ratio determines orientation. If legend is docked
        /// right or left then aspect ratio is compared against 4. If legend is
        /// docked top or bottom then aspect ratio is compared against 0.25. If
        /// result of comparison is larger then legend has vertical orientation.
        /// Otherwise, legend has horizontal orientation.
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
    /// Different ways that X and Y axes can be set to measure 2D data.
    /// </summary>
    public enum Chart2DTypeEnum
    {
        /// <summary>
        /// X axis is measured in terms of DataXValue, while 
        /// Y axis measured in terms of DataYValue.  
        /// One or more of the points (X1, Y1), (X2, Y2), (X3, Y3).....(Xn, Yn) or some specified subset of these point values may be drawn in one of the scatter styles, and possibly used to draw a fit line derived from the points using DataYValue.
        /// </summary>
        XYPlot,

        /// <summary>
        /// Data is drawn as pie charts.
        /// </summary>
        Pie,

        /// <summary>
        /// X axis is indexed, 
        /// Y axis is measured in terms of DataYValue
        /// while 
        /// This is the popular Bar Chart style, with one or more series of Y-value data being plotted against some indexed series of values along the X axis. 
        /// When more than one series of data are plotted, the data main be treated as a stacked data relationship, that is, the top of each bar is at the running total of its own value and all previously drawn series of that point.
        /// This ordering of the stacking may be controlled by C1Chart as determined by the stacking comparison operator chosen by the user (see Compass enumeration).
        /// </summary>
        Bar, 

        /// <summary>
        /// X axis is indexed, 
        /// Y axis is measured in terms of DataYValue while 
        /// This style draws an area between the zero line and the line connecting the points (0,Y1), (1,Y2), (2,Y3), (3,Y, ...(N-1,Yn) in cartesian coordinates, or using one of the angular style of the point coordinates around a polar origin.
        /// </summary>
        Area, 

        /// <summary>
        /// The X axis is measured both in degrees (0.0 - 360.0) and the Y-axis is indexed to draw a pie with lines drawn from pie center to one or more points (Y1, Y2, Y3, ...Yn) specified as radii in a Cartesian Coordinate System in C1Chart, but specified as angles around the polar origin when drawn in the X-Y view.  
        /// This style draws small points or lines between the plotted line connecting the n specified points. The parenthetical specification preceding is for Cartesian Coordinates as represented in float pairs (angle(x), radius(y). As before the radii are specified as (Y1, Y2, Y3, ...Yn)
        /// </summary>                
        Polar,

        /// <summary>
        /// X axis is measured in terms of DataXValue, 
        /// while Y axis measured in terms of DataYValue.  
        /// This style draws small points or lines between the plotted line connecting the n specified points. The (x,y) points draws lines as specified by (X1, Y1), (X2, Y2), (X3, Y3).....(Xn, Yn)
        /// </summary>
        Radar,

        /// <summary>
        /// X axis is measured in terms of DataXValue, 
        /// while Y axis measured in terms of DataYValue.  
        /// The Bubble View is a special kind of Marker Scatter Chart, where the in addition to the   X and Y  values specified by the series of values as points (X1,Y1), (X2, Y2), (X3,Y3).....(Xn, Yn) when the data is drawn using a Bubble style, each data point also specifies an additional value that controls the diameter of a bubble drawn as a circle to replace the standard XYPlot marker at the specified x,y in the plot area.  
        /// Allowing bubble size to reference the same underlying value assigned to the point across several such charts can create a Bubble action in display.
        /// </summary>
        Bubble,

        /// <summary>
        /// HiLo Data is a special set of data used to describe a series of of tuples {H, L) values for use with the 
        /// Open-High-Low-Close style charts commonly used in stock charting.
        /// This type must be specified in the series that data is to be drawing in a HiLo style.
        /// </summary>
        HiLo,
        
        /// <summary>
        /// HiLoData is a special set of data used to describe a series of of tuples {O, H, L, C) values for use with the 
        /// Open-High-Low-Close style charts commonly used in stock charting.  
        /// This type must be specified in the series that data is to be drawing in a HiLoClose style.
        /// </summary>
        HiLoOpenClose,

        /// <summary>
        /// HiLoData is a special set of data used to describe a series of of tuples {O, H, L, C) values for use with the 
        /// Candle style type charts commonly used in stock charting.  
        /// This type must be specified in the series that data is to be drawing in a Candle style.
        /// </summary>
        Candle
    }

    /// <summary>
    /// Specifies what sort of tick marks to draw for the axis.
    /// </summary>
    public enum TickMarksEnum
    {
        ///<summary>
        /// Does not draw any tick marks.
        ///</summary>
        None,
        ///<summary>
        /// Draws tickmarks inside.
        ///</summary>
        Inside,			
        ///<summary>
        /// Draws tickmarks outside.
        ///</summary>
        Outside,		
        ///<summary>
        /// Draws tickmarks from centerline both inside and outside.
        ///</summary>
        Cross			
    }

    /// <summary>
    /// Specifies whether to show, hide, or exclude data from a series from calcuations.
    /// </summary>
    public enum SeriesDisplayEnum
    {
        ///<summary>
        /// When set for a series, display the datum at the index value of the data question.
        ///</summary>
        Show,
        ///<summary>
        /// When set for a series indicates that datum at the index of the data in question is hidden, and replaced with the value 0.0.
        /// </summary>
        Hide,
        ///<summary>
        /// When set for a series indicates that datum at the index of the data in question is to be completely ignored for purpose of the calculation at hand.
        /// </summary>
        Exclude,
        ///<summary>
        /// When set for a series indicates that the datum at the index of the data in question should be displayed like any other point except when considering the value of the point for adjusting maximum and minimum computed values for the data. In such a case the point is completely ignored in computation of the axis parameters.
        /// </summary>
        ExcludeHoles
    }

    /// <summary>
    /// Specifies the shading used for drawing.
    /// </summary>
    public enum ShadingEnum
    {
        /// <summary>
        /// None
        /// </summary>
        None,
        /// <summary>
        /// ColorLight
        /// </summary>
        ColorLight,
        /// <summary>
        /// ColorDark
        /// </summary>
        ColorDark
    }

    /// <summary>
    /// Defines the plane used for 3D rotations.
    /// </summary>
    internal enum PlaneEnum
    {
        /// <summary>
        /// verical plane
        /// </summary>
        Vertical,
        /// <summary>
        /// horizontal plane
        /// </summary>
        Horizontal
    }

    /// <summary>
    /// Which axis this AxisBase belongs to .
    /// </summary>
    public enum AxisIdEnum
    {
        /// <summary>
        /// This is an X axis
        /// </summary>
        X,
        /// <summary>
        /// This is the primary Y axis
        /// </summary>
        Y,
        /// <summary>
        /// This is the second logical Y axis,
        /// and can used for differences in scale
        /// and/or contrasting data relationships.
        /// </summary>
        Y2
    }
    /// <summary>
    /// Style used for best fit lines
    /// </summary>
    internal enum FitTypeEnum
    {
        /// <summary>
        /// A straight line which connects the first and the last data point
        /// </summary>
        Line,
        /// <summary>
        /// A smoothed curve which passes through the points and both end points
        /// </summary>
        Spline,
        /// <summary>
        /// A smoothed curve which starts at the first point going through all the beziers points until the end point
        /// </summary>
        Beziers
    }
    /// <summary>
    /// Determines general chart type in the Chart2D object. The layout of the basic chart diagram.
    /// Includes an X, Y (primary), and a Y2 (optional).  
    /// There is a general layout type, and a general array layout where one specifies whether from a 
    /// single series nominal array just how many columns the plot should have.  This version of the control does not permit any more complicated array layout.
    /// </summary>
    public enum Chart2DLayoutEnum
    {
        /// <summary>
        /// General array layout.
        /// </summary>
        ArrayLayout,

        /// <summary>
        /// Like Array Layout but without specify how many columns to layout.
        /// </summary>
        GeneralLayout
    }

    /// <summary>
    /// Types of common axis position relationships.
    /// </summary>
    public enum CompassEnum
    {
        /// <summary>
        /// Value lies at the top of the axis.
        /// </summary>
        North,
        /// <summary>
        /// Value lies at the bottom of the axis.
        /// </summary>
        South,
        /// <summary>
        /// Value lies at the East of the axis.
        /// </summary>
        East,
        /// <summary>
        /// Value lies at the West of the axis.
        /// </summary>
        West
    }

    /// <summary>
    /// Type of alignment to use for horizontal positioning of the form.
    /// </summary>
    public enum AlignHorzEnum
    {
        /// <summary>
        /// Default alignment. Left-aligned for plain text, automatically determined for rich text.
        /// </summary>
        General,
        /// <summary>
        /// Specifies the text is near the origin (left edge).
        /// </summary>
        Near,
        /// <summary>
        /// Specifies the text is centered. 
        /// </summary>
        Center,
        /// <summary>
        /// Specifies the text is far from the origin (right edge).
        /// </summary>
        Far,		
        /// <summary>
        /// Specifies the text is justified. Ignored for plain text.
        /// </summary>
        Justify
    }
	
    /// <summary>
    /// Type of alignment to use for vertical positioning of the form.
    /// </summary>
    public enum AlignVertEnum
    {
        /// <summary>
        /// Specifies the text is aligned to the top of the display rectangle.
        /// </summary>
        Top,
        /// <summary>
        /// Specifies the text is aligned to the center of the display rectangle.
        /// </summary>
        Center,
        /// <summary>
        /// Specifies the text is aligned to the bottom of the display rectangle.
        /// </summary>
        Bottom
	
    }

    /// <summary>
    /// Represents alignment for images.
    /// </summary>
    internal enum AlignImageEnum
    {
        /// <summary>
        /// Image is not displayed.
        /// </summary>
        Hide,
        /// <summary>
        /// Image is aligned with the left edge.
        /// </summary>
        Left,
        /// <summary>
        /// Image is aligned with the right edge.
        /// </summary>
        Right,
        /// <summary>
        /// Image is aligned with the top edge.
        /// </summary>
        Top,
        /// <summary>
        /// Image is aligned with the bottom edge.
        /// </summary>
        Bottom,
        /// <summary>
        /// Image is centered.
        /// </summary>
        Center,
        /// <summary>
        /// Image is scaled to fit in display rect.
        /// </summary>
        Scale,
        /// <summary>
        /// Image is stretched to fit.
        /// </summary>
        Stretch,
        /// <summary>
        /// Image is tiled.
        /// </summary>
        Tile
    }
    /// <summary>
    /// Type of rotation to be applied to the form (clockwise).
    /// </summary>
    internal enum RotationEnum
    {
        /// <summary>
        /// .
        /// </summary>
        Rotate0,
        /// <summary>
        /// .
        /// </summary>
        Rotate90,
        /// <summary>
        /// .
        /// </summary>
        Rotate180,
        /// <summary>
        /// .
        /// </summary>
        Rotate270
    }
    /// <summary>
    /// Defines the gradient style.
    /// </summary>
    /// <remarks>
    /// Styles of whole bunch.
    /// </remarks>
    internal enum GradientStyleEnum
    {
        /// <summary>
        /// No gradient.
        /// </summary>
        None,
        /// <summary>
        /// Starts at upper and ends at lower boundary.
        /// </summary>
        Horizontal,
        /// <summary>
        /// Reaches its maximum color at the center.
        /// </summary>
        HorizontalCenter,
        /// <summary>
        /// Starts at left and ends at right boundary.
        /// </summary>
        Vertical,
        /// <summary>
        /// Reaches its maximum color at the center.
        /// </summary>
        VerticalCenter,
        /// <summary>
        /// Goes through from the back top corner to
        /// the bottom front corner.
        /// </summary>
        Diagonal,
        /// <summary>
        /// Reaches its maximum color at the center.
        /// </summary>
        DiagonalCenter,
        /// <summary>
        /// Goes through from the bottom front corner to
        /// the top back corner.
        /// </summary>
        DiagonalBack,
        /// <summary>
        /// Reaches its maximum color at the center.
        /// </summary>
        DiagonalBackCenter,
        /// <summary>
        /// Starts at the center and goes radially towards boundaries.
        /// </summary>
        Radial,
        /// <summary>
        /// Starts at the boundaries and goes towards the center.
        /// </summary>
        FromCenter
    }

    /// <summary>
    /// Defines how axis annotations are produced.
    /// </summary>
    public enum AnnotationMethodEnum
    {
        /// <summary>
        /// Annotations show the values.
        /// </summary>
        Values,
        /// <summary>
        /// Annotations show the value labels.
        /// </summary>
        ValueLabels
    }

    /// <summary>
    /// Defines how a label is attached.
    /// </summary>
    public enum AttachMethodEnum
    {
        /// <summary>
        /// Attached to client coordinates.
        /// </summary>
        Coordinate,
        /// <summary>
        /// Attached to data coordinates.
        /// </summary>
        DataCoordinate,
        /// <summary>
        /// Attached to a data point by index.
        /// </summary>
        DataIndex,
        /// <summary>
        /// Attached to a data point by index and Y value.
        /// </summary>
        DataIndexY
    }

    /// <summary>
    /// Border styles.
    /// </summary>
    public enum BorderStyleEnum
    {
        /// <summary>
        /// Border style has not been specified.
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

    /// <summary>
    /// Defines how bubble sizes are measured.
    /// </summary>
    public enum BubbleMethodEnum
    {
        /// <summary>
        /// Size gives the diameter.
        /// </summary>
        Diameter,
        /// <summary>
        /// Size gives the area.
        /// </summary>
        Area
    }

    /// <summary>
    /// Regions of the chart.
    /// </summary>
    public enum ChartRegionEnum
    {
        /// <summary>
        /// No region.
        /// </summary>
        None,
        /// <summary>
        /// The control.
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
        ChartArea,
        /// <summary>
        /// The X axis.
        /// </summary>
        XAxis,
        /// <summary>
        /// The Y axis.
        /// </summary>
        YAxis,
        /// <summary>
        /// The Y2 axis.
        /// </summary>
        Y2Axis,
        /// <summary>
        /// The plot area.
        /// </summary>
        PlotArea,
        /// <summary>
        /// A chart label.
        /// </summary>
        ChartLabel
    }

    /// <summary>
    /// Coordinates considered when searching for the nearest point.
    /// </summary>
    public enum CoordinateFocusEnum
    {
        /// <summary>
        /// X coordinate only.
        /// </summary>
        XCoord,
        /// <summary>
        /// Y coordinate only.
        /// </summary>
        YCoord,
        /// <summary>
        /// Both X and Y coordinates.
        /// </summary>
        XandYCoord
    }

    /// <summary>
    /// Formats used for values in labels.
    /// </summary>
    public enum FormatEnum
    {
        /// <summary>
        /// Manual numeric format.
        /// </summary>
        NumericManual,
        /// <summary>
        /// Currency.
        /// </summary>
        NumericCurrency,
        /// <summary>
        /// General number.
        /// </summary>
        NumericGeneral,
        /// <summary>
        /// Exponential number.
        /// </summary>
        NumericExponential,
        /// <summary>
        /// Percentage.
        /// </summary>
        NumericPercentage,
        /// <summary>
        /// Round-trip number.
        /// </summary>
        NumericRoundtrip,
        /// <summary>
        /// Hexadecimal number.
        /// </summary>
        NumericHexadecimal,
        /// <summary>
        /// Manual date format.
        /// </summary>
        DateManual,
        /// <summary>
        /// Short date.
        /// </summary>
        DateShort,
        /// <summary>
        /// Long date.
        /// </summary>
        DateLong,
        /// <summary>
        /// Long date with short time.
        /// </summary>
        DateFullShortTime,
        /// <summary>
        /// Long date with long time.
        /// </summary>
        DateFull,
        /// <summary>
        /// General date with short time.
        /// </summary>
        DateGeneralShortTime,
        /// <summary>
        /// General date with long time.
        /// </summary>
        DateGeneral,
        /// <summary>
        /// Month and day.
        /// </summary>
        DateMonth,
        /// <summary>
        /// RFC1123 date.
        /// </summary>
        DateRFC1123,
        /// <summary>
        /// Sortable date.
        /// </summary>
        DateSortable,
        /// <summary>
        /// Short time.
        /// </summary>
        DateShortTime,
        /// <summary>
        /// Long time.
        /// </summary>
        DateLongTime,
        /// <summary>
        /// Universal sortable date.
        /// </summary>
        DateUniversalSortable,
        /// <summary>
        /// Universal date.
        /// </summary>
        DateUniversal,
        /// <summary>
        /// Year.
        /// </summary>
        DateYear
    }

    /// <summary>
    /// Line patterns.
    /// </summary>
    public enum LinePatternEnum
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
        /// Dotted line.
        /// </summary>
        Dot,
        /// <summary>
        /// Dashes and dots.
        /// </summary>
        DashDot,
        /// <summary>
        /// Dashes and two dots.
        /// </summary>
        DashDotDot,
        /// <summary>
        /// No line.
        /// </summary>
        None
    }

    /// <summary>
    /// Symbol shapes.
    /// </summary>
    public enum SymbolShapeEnum
    {
        /// <summary>
        /// No symbol.
        /// </summary>
        None,
        /// <summary>
        /// Box.
        /// </summary>
        Box,
        /// <summary>
        /// Dot.
        /// </summary>
        Dot,
        /// <summary>
        /// Triangle.
        /// </summary>
        Tri,
        /// <summary>
        /// Diamond.
        /// </summary>
        Diamond,
        /// <summary>
        /// Inverted triangle.
        /// </summary>
        InvertedTri,
        /// <summary>
        /// Star.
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
        /// Cross.
        /// </summary>
        Cross,
        /// <summary>
        /// Diagonal cross.
        /// </summary>
        DiagCross,
        /// <summary>
        /// Circle.
        /// </summary>
        Circle,
        /// <summary>
        /// Square.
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
    #endregion

    #region * Delegates
    /// <summary>
    /// Delegate for ChartDataEvent
    /// </summary>
    public delegate void ChartDataEventHandler(object sender, ChartDataEventArgs e);
    /// <summary>
    /// Delegate for ChartDataSeriesEvent
    /// </summary>
    public delegate void ChartDataSeriesEventHandler(object sender, ChartDataSeriesEventArgs e);
    #endregion

    #region * Interfaces
    /// <summary>
    /// Provides fasted access to points and series coordinates
    /// </summary>
    internal interface iPlotCache
    {
        /// <summary>
        /// Returns the data value of a point, identified by series index and point index.
        /// </summary>
        PointD getChartDataPoint(int seriesIndex, int pointIndex);
        /// <summary>
        /// Converts data coordinates to client pixels, for example x=2.5, y=10.0 to a Point.
        /// </summary>
        Point getCoordFromDataCoord(double x, double y);
        /// <summary>
        /// The inverse of getCoordFromDataCoord: converts pixels back to data coordinates.
        /// </summary>
        PointD getDataCoordFromCoord(int x, int y);
        /// <summary>
        /// Returns the pixel position of a data point.
        /// </summary>
        Point getChartDataPointPosition(int seriesIndex, int pointIndex);
        /// <summary>
        /// Returns a radial offset vector for a point.
        /// </summary>
        PointD getUnitRadialOffsets(int series, int pointIndex);
        /// <summary>
        /// Returns an orthogonal offset vector for a point.
        /// </summary>
        PointD getUnitOrthogonalOffsets(int series, int pointIndex);
        /// <summary>
        /// Finds the point nearest to a pixel. Focus picks which coordinates count toward the
        /// distance. The bool result reports whether a point was found; the out parameters carry
        /// the indexes and the distance.
        /// </summary>
        bool getNearestDataPoint(int x, int y, CoordinateFocusEnum focus, out int seriesIndex, out int pointIndex, out int distance);
        /// <summary>
        /// Returns the pixel rectangle covered by a data point.
        /// </summary>
        Rectangle getRectFromDataIndex(int seriesIndex, int pointIndex);

        /// <summary>
        /// The number of cached 3D polygons. Valid indexes for the two methods below run from 0 to
        /// this count minus 1.
        /// </summary>
        int get3DPolyCount();
        /// <summary>
        /// Returns the series and point index behind polygon i.
        /// </summary>
        Point get3DPolyDataIndex(int i);
        /// <summary>
        /// Returns the vertices of polygon i.
        /// </summary>
        PointF[] get3DPoly(int i);
    }

    /// <summary>
    /// Implemented by classes that need to be able to notify the <see cref="StyleChanged" />
    /// event on their container.
    /// </summary>
    public interface iNotifyChanges
    {
        /// <summary>
        /// Notify the <see cref="StyleChanged" /> event on the container
        /// </summary>
        void NotifyChanges();
    }
    #endregion
}
