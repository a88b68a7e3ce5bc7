using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Runtime.InteropServices;
using C1.Win.C1ChartBase;
using System.Windows.Forms;

namespace C1.Win.C1ChartBase
{
	#region baseChartStyle Class

	// provide a repackaged Style object that can be ref'ed as an editable property

	/// <summary>
	///  baseChartStyle is a wrapper around C1.Util.Styles.Style.  It is
	///  a structure that holds colors, fonts, alignments, and a variety of styling attributes
	///  that can be applied to a control.  baseChartStyle exposes some of the wrapped
	///  attributes as public members so they can be edited at design time.
	/// </summary>
	[TypeConverter(typeof(c1ChartTypeConverter))]
	public class baseChartStyle
	{
		private baseChartBorder m_border;
		private C1.Util.Styles.Style m_style;
		private C1.Util.Styles.Style m_defaultStyle = null;
		/// <summary>
		/// This suffix names the per-style default that setAsDefaultStyle inserts as the parent,
		/// for example "Legend" gets "Legend.default".
		/// </summary>
		private const string defExtension = ".default";

		#region Constructors
		/// <summary>
		/// Construct a baseChartStyle object based on the C1.Util.Styles.Style
		/// parameter.  baseChartStyle instances are to contain references to the 
		/// C1.Util.Styles.Style object.
		/// </summary>
		/// <param name="s">A C1.Util.Styles.Style object to reference and initialize
		/// this instance.
		/// </param>
		public baseChartStyle(C1.Util.Styles.Style s)
		{
			m_style = s;
			// The border is created after m_style is set, since it is built from this wrapper.
			m_border = new baseChartBorder(this);
			// Subscribing here ties this wrapper's lifetime to the style's event list until
			// RemoveFromContext or setStyle detaches it.
			m_style.StyleChanged += new C1.Util.Styles.StyleEventHandler(OnC1StyleChanged);
		}

		/// <summary>
		/// Construct a baseChartStyle object based on the C1.Util.Styles.Style
		/// parameter.  
		/// </summary>
		/// <param name="s">A C1.Util.Styles.Style object to reference and initialize
		/// this instance.
		/// </param>
		/// <param name="borderInherits">
		/// Do the border object borrow its properties from this style object
		/// (true) or do the have properties of their own (false).
		/// </param>
		public baseChartStyle(C1.Util.Styles.Style s, bool borderInherits)
		{
			m_style = s;
			m_border = new baseChartBorder(this, borderInherits);
			m_style.StyleChanged += new C1.Util.Styles.StyleEventHandler(OnC1StyleChanged);
		}
		#endregion

		#region event handling
		/// <summary>
		///  Define the event handler that associates with
		///  C1.Util.Styles.StyleEventArgs events.  This
		///  is a class designed to limit exposure to the
		///  C1.Util.Styles namespace by the C1ChartBase
		///  package
		/// </summary>
		public event baseChartStyleEventHandler StyleChanged;

		/// <summary>
		/// Raise associated baseChartStyleEventArgs events to regsitered event
		/// handlers.
		/// </summary>
		/// <param name="e">
		/// The data associated with the event.
		/// </param>
		protected void OnStyleChanged(baseChartStyleEventArgs e)
		{
			if (StyleChanged != null)
				StyleChanged(this, e);
		}

		/// <summary>
		/// Respond to apRead wrapper changes.  Repackage the changes using
		/// baseChartStyle instances, and then raise a baseChartStyleEventArgs
		/// event.
		/// </summary>
		/// <param name="sender">
		/// The apRead substrate object being changed
		/// </param>
		/// <param name="e">
		/// The C1.Util.Styles.StyleEventArgs object describing the event.
		/// </param>
		public void OnC1StyleChanged(object sender, C1.Util.Styles.StyleEventArgs e) 
		{
			// The library event is wrapped so subscribers see this wrapper as the source rather
			// than the underlying style.
			OnStyleChanged(new baseChartStyleEventArgs(this, e));
		}
		#endregion

		#region Member Functions

		/// <summary>
		/// Draw a box with size and shape described in a Rectangle.
		///
		/// This function draws a string in the specified font and
		/// colors using the background brush to fill the background,
		/// hence providing an automatic opaque background.
		///
		/// The string is wrapped if necessary to fit within the bounding
		/// rectangle.  There are alignment properties used to control
		/// placement of the string and other attributes that affect the
		/// size.  it is the responsibility of the user to ensure that
		/// the clipping rectangle is set before drawing.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="r">
		/// the Rectangle object in which to draw
		/// </param>
		/// <param name="s">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  s and img cannot both be null
		/// </remarks>
		public virtual void Draw(Graphics g, Rectangle r, String s, Image img) 
		{
			m_style.Render(g, r, s, img);
		}

		/// <summary>
		/// Draw only the content part of the box, no padding or borders.
		/// The content part of the box contains only the text or image,
		/// and all padding inside the border has been removed.  This
		/// function is similar to Draw, but does not take account of
		/// borders or padding.
		/// 
		/// This function draws a string in the specified font and
		/// colors using the background brush to fill the background,
		/// hence providing an automatic opaque background.
		///
		/// The string is wrapped if necessary to fit within the bounding
		/// rectangle.  There are alignment properties used to control
		/// placement of the string and other attributes that affect the
		/// size.  it is the responsibility of the user to ensure that
		/// the clipping rectangle is set before drawing.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="r">
		/// the Rectangle object in which to draw
		/// </param>
		/// <param name="s">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  s and img cannot both be null
		/// </remarks>
		public virtual void DrawContent(Graphics g, Rectangle r, String s, Image img) 
		{
			m_style.RenderContent(g, r, s, img);
		}

		/// <summary>
		/// Allow retrieval of the apRead C1.Util.Styles.Style object.
		/// </summary>
		/// <returns>
		/// C1.Util.Styles.Style
		/// </returns>
		public C1.Util.Styles.Style utilStyle() 
		{
			return m_style;
		}

		/// <summary>
		///  Compute the width of text within an outer box of a given height.  This
		///  function calculates a minimum width required within the outside dimensions.
		///  The padding, borders, calculations take into account supplied dimensions.
		///  That is, this width calculation takes into account padding, border width
		///  (not position), and borders that are only partially visible within the
		///  supplied height.
		///
		///  Within the supplied height, this function calculates a height for the
		///  text string.  That is, it takes into account text alignments, clipping,
		///  and wrap mode.
		///
		///  Images are accounted for appropriately in the sizing math.  If an image
		///  is provided, the text size is calculated with respect to the image.  That
		///  is, text could be ignored if it does not fit within the supplied width.
		///  It can also be built based on an image if the image sizes to the supplied
		///  height.  There are styles to manage this behavior.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="height">
		/// the supplied height of the outer box in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// int
		/// </returns>
		public int GetWidth(Graphics g, int height, String str, Image img) 
		{
			return m_style.GetWidth( g, height, str, img );
		}



		/// <summary>
		///  Compute the height of text within an outer box of a given width.  This
		///  function calculates a minimum height required within the outside dimensions.
		///  The padding, borders, calculations take into account supplied dimensions.
		///  That is, this height calculation takes into account padding, border height
		///  (not position), and borders that are only partially visible within the
		///  supplied width.
		///
		///  Within the supplied width, this function calculates a height for the
		///  text string.  That is, it takes into account text alignments, clipping,
		///  and wrap mode.
		///
		///  Images are accounted for appropriately in the sizing math.  If an image
		///  is provided, the text size is calculated with respect to the image.  That
		///  is, text could be ignored if it does not fit within the supplied width.
		///  It can also be built based on an image if the image sizes to the supplied
		///  height.  There are styles to manage this behavior.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="width">
		/// the supplied width of the outer box in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  s and img cannot both be null
		/// </remarks>
		/// <returns>
		/// int
		/// </returns>
		public int GetHeight(Graphics g, int width, String str, Image img) 
		{
			return m_style.GetHeight( g, width, str, img );
		}

		/// <summary>
		///  Compute the size of text within an outer box given a Size object.
		///
		///  User can supply a single size dimension as zero.  In that case, the
		///  return value contains the size needed to maintain the zero'ed out
		///  dimension.
		///
		///  This function calculates a minimum size required within the outside dimensions.
		///  The padding, borders, calculations take into account supplied dimensions.
		///  That is, this size calculation takes into account padding, border width and height
		///  (not position), and borders that are only partially visible within the
		///  supplied width.
		///
		///  Within the supplied size, this function calculates a size for the
		///  text string.  That is, it takes into account text alignments, clipping,
		///  and wrap mode.
		///
		///  Images are accounted for appropriately in the sizing math.  If an image
		///  is provided, the text size is calculated with respect to the image.  That
		///  is, text could be ignored if it does not fit within the supplied width.
		///  It can also be built based on an image if the image sizes to the supplied
		///  height.  There are styles to manage this behavior.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="sz">
		/// the supplied Size of the outer box in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// SizeF
		/// </returns>
		public SizeF GetSize(Graphics g, SizeF sz, String str, Image img) 
		{
			return m_style.GetSize( g, sz, str, img );
		}

		/// <summary>
		///  Compute the size of text within an outer box given a Size object.
		///  (Integer version of GetSize)
		///
		///  User can supply a single size dimension as zero.  In that case, the
		///  return value contains the size needed to maintain the zero'ed out
		///  dimension.
		///
		///  This function calculates a minimum size required within the outside dimensions.
		///  The padding, borders, calculations take into account supplied dimensions.
		///  That is, this size calculation takes into account padding, border width and height
		///  (not position), and borders that are only partially visible within the
		///  supplied width.
		///
		///  Within the supplied size, this function calculates a size for the
		///  text string.  That is, it takes into account text alignments, clipping,
		///  and wrap mode.
		///
		///  Images are accounted for appropriately in the sizing math.  If an image
		///  is provided, the text size is calculated with respect to the image.  That
		///  is, text could be ignored if it does not fit within the supplied width.
		///  It can also be built based on an image if the image sizes to the supplied
		///  height.  There are styles to manage this behavior.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="sz">
		/// the supplied Size of the outer box in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// Size
		/// </returns>
		public Size GetSize(Graphics g, Size sz, String str, Image img) 
		{
			SizeF z = new SizeF(sz.Width, sz.Height);
			z = this.GetSize( g, z, str, img );
			// Conversion back to int truncates toward zero, so 12.9 becomes 12. Callers needing
			// the full extent should use the SizeF overload.
			return( new Size( (int)z.Width, (int)z.Height ) );
		}

		/// <summary>
		///  Compute the width of content within an outer box of a given height.  This
		///  function calculates a minimum width required for the content within the
		///  supplied height.
		///
		///  This calculation does not take account of padding, borders, or other non-content
		///  aspects of content size calculations.
		///
		///  The minimum width takes into account text alignments, clipping, and wrap mode
		///  to do its calculation.
		///
		///  If an image is supplied, its size is taken into account.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="height">
		/// the supplied height in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// int
		/// </returns>
		public int GetContentWidth(Graphics g, int height, String str, Image img) 
		{
			return m_style.GetContentWidth( g, height, str, img );
		}

		/// <summary>
		///  Compute the height of content within an outer box of a given width.  This
		///  function calculates a minimum height required for the content within the
		///  supplied height.
		///
		///  This calculation does not take account of padding, borders, or other non-content
		///  aspects of content size calculations.
		///
		///  The minimum width takes into account text alignments, clipping, and wrap mode
		///  to do its calculation.
		///
		///  If an image is supplied, its size is taken into account.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="width">
		/// the supplied width in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// int
		/// </returns>
		public int GetContentHeight(Graphics g, int width, String str, Image img) 
		{
			return m_style.GetContentHeight( g, width, str, img );
		}

		/// <summary>
		///  Compute the size of content within an outer box of a given size.  This
		///  function calculates a minimum size required for the content within the
		///  supplied size.
		///
		///  This calculation does not take account of padding, borders, or other non-content
		///  aspects of content size calculations.
		///
		///  The minimum size takes into account text alignments, clipping, and wrap mode
		///  to do its calculation.
		///
		///  If an image is supplied, its size is taken into account.
		///
		///  If zero is supplied for width or height, the zero is replaced with the calculated
		///  value so users might find it easier to work with this method than with two separate
		///  ones.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="sz">
		/// the supplied size in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// SizeF
		/// </returns>
		public SizeF GetContentSize(Graphics g, SizeF sz, String str, Image img) 
		{
			return m_style.GetContentSize( g, sz, str, img );
		}

		/// <summary>
		///  Compute the size of content within an outer box of a given size.  This
		///  function calculates a minimum size required for the content within the
		///  supplied size.
		///
		///  This calculation does not take account of padding, borders, or other non-content
		///  aspects of content size calculations.
		///
		///  The minimum size takes into account text alignments, clipping, and wrap mode
		///  to do its calculation.
		///
		///  If an image is supplied, its size is taken into account.
		///
		///  If zero is supplied for width or height, the zero is replaced with the calculated
		///  value so users might find it easier to work with this method than with two separate
		///  ones.
		/// </summary>
		/// <param name="g">
		/// the Graphics object onto which to draw
		/// </param>
		/// <param name="sz">
		/// the supplied size in which to draw
		/// </param>
		/// <param name="str">
		/// the String to be drawn
		/// </param>
		/// <param name="img">
		/// the Image to be drawn
		/// </param>
		/// <remarks>
		/// note:  str and img cannot both be null
		/// </remarks>
		/// <returns>
		/// Size
		/// </returns>
		public Size GetContentSize(Graphics g, Size sz, String str, Image img) 
		{
			SizeF z = new SizeF((float)sz.Width, (float)sz.Height);
			z = this.GetContentSize( g, z, str, img );
			// Truncates like GetSize, so a fractional content size loses up to one pixel.
			return( new Size( (int)z.Width, (int)z.Height ) );
		}

		/// <summary>
		///  Subtract the padding, border, upper left corner, and outlining position
		///  from the supplied Rectangle in order to return a rectangle that best represents
		///  where to render the text and/or image payload.
		///
		/// Note that the input rectangle contains upper left corner and width/height so this
		/// is a transformation of the careful definition of drawing area now in place to
		/// service backdrops and large members in the future.
		/// </summary>
		/// <param name="r">
		/// </param>
		/// <returns>
		/// Rectangle
		/// </returns>
		public Rectangle GetInnermostRect(Rectangle r) 
		{
			return m_style.GetInnermostRect(r);
		}

		/// <summary>
		/// Returns true when the text style is rotated vertical (90 or 270 degrees).
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		public bool IsVertical() 
		{
			// The cast assumes the Rotation attribute always resolves to a RotationEnum value.
			C1.Util.Styles.RotationEnum r = 
				(C1.Util.Styles.RotationEnum)m_style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.Rotation);
			return( (r == C1.Util.Styles.RotationEnum.Rotate90) ||  (r == C1.Util.Styles.RotationEnum.Rotate270) );	
		}

		/// <summary>
		///  baseChartStyle instances are to contain references to C1.Util.Styles.Style
		///  objects.  This function is a buffer to the parent who might want to remove
		///  the Style object from its context.
		///
		///  However, C1Chart's internal workings often find it convenient to start
		///  things with a copy of an existing style, modify it slightly, and insert the
		///  result into a context.
		///
		///  Without this function, you end up with either orphaned copies or using the
		///  same copy in multiple places.  While in certain cases the inheritance model
		///  handles this behavior, it is not the right thing to do when you start
		///  resetting attributes to inherit.  In some cases you end up with circular inheritance
		///  chains that cause stack overflow errors.
		///
		///  While in this scenario, onChartStyleChanged still works, but what you really
		///  wanted is:
		///
		///  myParent.myChartStyleCollection.remove( style );
		///
		/// </summary>
		internal void RemoveFromContext() 
		{
			// The handler is detached before removal so the removed style no longer notifies this
			// wrapper.
			m_style.StyleChanged -= new C1.Util.Styles.StyleEventHandler(OnC1StyleChanged);
			C1.Util.Styles.StyleContext sc = m_style.GetContext();
			sc.RemoveStyle(m_style);
		}

		/// <summary>
		/// Returns the dominant alignment over all lines of a string in bitmap font.
		/// </summary>
		/// <param name="str">
		/// </param>
		/// <returns>
		/// AlignHorzEnum
		/// </returns>
		public C1.Util.Styles.AlignHorzEnum GetGeneralAlignment( String str ) 
		{
			return m_style.GetGeneralAlignment( str );
		}
		#endregion;
		#region Define public properties
		#region Border

		/// <summary>
		/// baseChartStyle instances always contain a border object.  For backward compatibility, this
		/// object might be completely different depending on context.  In old-style list, 2D, and
		/// other classes, the Border object is intended to be shared and inherited.  So there is
		/// only one Border object and all baseChartStyle instances normalize their border settings
		/// to show from the single border object instance.  However, in new style ObjectModel
		/// Bar, Marker, and other classes, the Border object is not shared, inherited, or otherwise
		/// normalized.  It is always separate and unique per styles instance and can be looked at
		/// and worked with like any other asymmetric styles attribute.
		/// </summary>
		[Category("Appearance")]
		[Description("Gets the border object")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public baseChartBorder Border 
		{
			get 
			{ 
				return m_border; 
			}
		}

		/// <summary>
		/// Return true if Border needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _BorderSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.Border ) );
		}

		/// <summary>
		/// Remove instance specialization of Border
		/// </summary>
		internal void _BorderReset() 
		{
			// The Border attribute is only removed when the border inherits from this style. A
			// border with its own properties keeps its specialisation.
			if( m_border.inherits )
				m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.Border );
		}
		#endregion;

		#region BackColor

		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The Color Value will be set or retrieved. 
		/// </value>
		[Description("Gets or sets the backcolor")]
		[Category("Appearance")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public System.Drawing.Color BackColor 
		{
			get 
			{ 
				// The getter casts to SolidBrush, so the BackColor attribute must always hold a
				// SolidBrush. The setter keeps this by always wrapping the value.
				return 
					((System.Drawing.SolidBrush)
						m_style.GetAttribute(
							C1.Util.Styles.StyleAttributesEnum.BackColor)).Color; 
			}

			set 
			{ 
				m_style.SetAttribute( 
					C1.Util.Styles.StyleAttributesEnum.BackColor, 
					new System.Drawing.SolidBrush(value)); 
				// The border is refreshed after any colour change because its transparent colour
				// is derived from these colours.
				m_border.UpdateTransparentColor();
			}
		}

		/// <summary>
		/// Return true if BackColor needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _BackColorSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.BackColor ) );
		}

		/// <summary>
		/// Remove instance specialization of BackColor
		/// </summary>
		internal void _BackColorReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.BackColor ); 
		}
		#endregion;

		#region ForeColor
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The Color Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets the forecolor")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public System.Drawing.Color ForeColor 
		{ 
			get 
			{ 
				return 
					((System.Drawing.SolidBrush)
						(m_style.GetAttribute(
							C1.Util.Styles.StyleAttributesEnum.ForeColor))).Color;
			}

			set 
			{ 
				m_style.SetAttribute( 
					C1.Util.Styles.StyleAttributesEnum.ForeColor, 
					new System.Drawing.SolidBrush(value)); 
				m_border.UpdateTransparentColor();
			}
		}

		/// <summary>
		/// Return true if ForeColor needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _ForeColorSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.ForeColor ) );
		}

		/// <summary>
		/// Remove instance specialization of ForeColor
		/// </summary>
		internal void _ForeColorReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.ForeColor ); 
		}
		#endregion;

		#region Font
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The Font Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets the font object")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public System.Drawing.Font Font 
		{
			get 
			{ 
				return (System.Drawing.Font)m_style.GetAttribute( C1.Util.Styles.StyleAttributesEnum.Font );
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.Font, value);
			}
		}

		/// <summary>
		/// Return true if Font needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _FontSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.Font ) );
		}

		/// <summary>
		/// Remove instance specialization of Font
		/// </summary>
		internal void _FontReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.Font ); 
		}
		#endregion;

		#region Opaque
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The bool Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets the opaqueness of the background")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Opaque 
		{
			get 
			{ 
				return (bool)m_style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.Opaque); 
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.Opaque, value); 
			}
		}

		/// <summary>
		/// Return true if Opaque needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _OpaqueSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.Opaque ) );
		}

		/// <summary>
		/// Remove instance specialization of Opaque
		/// </summary>
		internal void _OpaqueReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.Opaque ); 
		}
		#endregion;

		#region HorizontalAlignment
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The C1.Util.Styles.AlignHorzEnum Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets the text horizontal alignment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public C1.Util.Styles.AlignHorzEnum HorizontalAlignment 
		{
			get 
			{ 
				return (C1.Util.Styles.AlignHorzEnum)m_style.GetAttribute( C1.Util.Styles.StyleAttributesEnum.AlignHorz );
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.AlignHorz, value); 
			}
		}

		/// <summary>
		/// Return true if HorizontalAlignment needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _HorizontalAlignmentSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.AlignHorz ) );
		}

		/// <summary>
		/// Remove instance specialization of HorizontalAlignment
		/// </summary>
		internal void _HorizontalAlignmentReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.AlignHorz ); 
		}
		#endregion;

		#region VerticalAlignment
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The C1.Util.Styles.AlignVertEnum Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets the text vertical alignment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public C1.Util.Styles.AlignVertEnum VerticalAlignment 
		{
			get 
			{ 
				return (C1.Util.Styles.AlignVertEnum)m_style.GetAttribute( C1.Util.Styles.StyleAttributesEnum.AlignVert );
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.AlignVert, value); 
			}
		}

		/// <summary>
		/// Return true if VerticalAlignment needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _VerticalAlignmentSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.AlignVert ) );
		}

		/// <summary>
		/// Remove instance specialization of VerticalAlignment
		/// </summary>
		internal void _VerticalAlignmentReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.AlignVert ); 
		}
		#endregion;

		#region ImageAlignment
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The C1.Util.Styles.AlignImageEnum Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets the image alignment")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public C1.Util.Styles.AlignImageEnum ImageAlignment 
		{
			get 
			{ 
				return (C1.Util.Styles.AlignImageEnum)m_style.GetAttribute( C1.Util.Styles.StyleAttributesEnum.AlignImage );
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.AlignImage, value); 
			}
		}

		/// <summary>
		/// Return true if ImageAlignment needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _ImageAlignmentSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.AlignImage ) );
		}

		/// <summary>
		/// Remove instance specialization of ImageAlignment
		/// </summary>
		internal void _ImageAlignmentReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.AlignImage ); 
		}
		#endregion;

		#region Rotation
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The C1.Util.Styles.RotationEnum Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets the text orientation")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public C1.Util.Styles.RotationEnum Rotation 
		{
			get 
			{ 
				return (C1.Util.Styles.RotationEnum)m_style.GetAttribute( C1.Util.Styles.StyleAttributesEnum.Rotation);
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.Rotation, value); 
			}
		}

		/// <summary>
		/// Return true if Rotation needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _RotationSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.Rotation) );
		}

		/// <summary>
		/// Remove instance specialization of Rotation
		/// </summary>
		internal void _RotationReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.Rotation); 
		}
		#endregion;

		#region Autowrap
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The bool Value will be set or retrieved. 
		/// </value>
		[Category("Appearance")]
		[Description("Gets or sets whether text automatically wraps")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Autowrap 
		{
			get 
			{ 
				return (bool)m_style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.Wrap); 
			}

			set 
			{ 
				m_style.SetAttribute( C1.Util.Styles.StyleAttributesEnum.Wrap, value); 
			}
		}

		/// <summary>
		/// Return true if Autowrap needs to be serialized
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool _AutowrapSpecialized() 
		{
			return( m_style.HasAttribute( C1.Util.Styles.StyleAttributesEnum.Wrap ) );
		}

		/// <summary>
		/// Remove instance specialization of Autowrap
		/// </summary>
		internal void _AutowrapReset() 
		{ 
			m_style.RemoveAttribute( C1.Util.Styles.StyleAttributesEnum.Wrap ); 
		}
		#endregion;

		#region isSpecialized

		/// <summary>
		/// Some styles in the DV are intended to be an inheritance and
		/// do not display or published.  Those styles are not
		/// made available through get/set properties.  In some cases
		/// we might look at them to see they exist or copy without bothering
		/// to change their name, but when we colonize or want to see that the
		/// style exists then we introduce it.  Likewise, some utility functions
		/// look at object contexts for specialization of this style, but do not
		/// want the default or intended-as-inheritted styles to count.
		/// </summary>
		/// <returns>
		/// bool
		/// </returns>
		internal bool isSpecialized() 
		{
			// HasAttributes returns a count, so any non-zero number of own attributes counts as
			// specialised.
			return !( m_style.HasAttributes() == 0 );
		}

		/// <summary>
		/// clearSpecialization - reset this Style.  Takes Style and removes all attributes
		/// as if it were just allocated.
		/// </summary>
		internal void clearSpecialization() 
		{
			// Unlike ClearQuietly in setAsDefaultStyle, this Clear is the normal form.
			m_style.Clear();
		}

		#endregion

		#region rename
		/// <summary>
		/// setStyle - replace the instance attribute internal Style reference with
		/// a different one.  Wire up event handlers to the new one.
		/// </summary>
		/// <param name="style">
		/// </param>
		internal void setStyle(C1.Util.Styles.Style style) 
		{
			// The handler is unhooked before the swap so the old style no longer raises events
			// through this wrapper.
			if( m_style != null )
				m_style.StyleChanged -= new C1.Util.Styles.StyleEventHandler(OnC1StyleChanged);
			m_style = style;

			//
			// in cases where baseChartStyle style class members are set as inherit,
			// the Border class won't show that as a setable property.  Instead it
			// will show the default values which apply.
			//
			// Reset the internal Border class properties.
			//
			// this is required in cases where family files are getting styles from alternate
			// sources in C1StyleUtility in the ChartLib.
			//
			m_border.refreshBorderInternals();

			m_style.StyleChanged += new C1.Util.Styles.StyleEventHandler(OnC1StyleChanged);

			C1.Util.Styles.Style parent = m_style.GetParent();
			// A style can report itself as its own parent. That case is excluded so it is not
			// taken as its own default.
			if( (parent != null) && (!parent.Equals( m_style ) ) )
			{
				string nameTest;
				nameTest = m_style.GetName()+defExtension;
				// The default style is only adopted when the parent follows the "<name>.default"
				// naming produced by setAsDefaultStyle, and an existing one is never replaced.
				if( (parent.GetName() == nameTest) && (m_defaultStyle == null) )
				{
					C1.Util.Styles.StyleContext sc = m_style.GetContext();
					m_defaultStyle = sc.GetStyle(nameTest);
				}
			}
		}

		/// <summary>
		/// setStyle - look for the named Style (string) in the context of the supplied
		/// existing Style (styleInContext) and use it as this instance's Style.
		/// </summary>
		/// <param name="styleName">
		/// </param>
		/// <param name="styleInContext">
		/// </param>
		internal void setStyle(String styleName, C1.Util.Styles.Style styleInContext) 
		{
			// Nothing is looked up when no style is currently held. A name missing from the new
			// context passes whatever GetStyle returns straight into setStyle.
			if( m_style != null ) 
			{
				C1.Util.Styles.StyleContext sc = styleInContext.GetContext();
				C1.Util.Styles.Style s = sc.GetStyle(styleName);
				setStyle(s);
			}
		}
		/// <summary>
		/// replaceStyle - given a Style instance in another context, use the style with
		/// the name of the currently held m_style instance from that context.
		///
		/// initialize by name, but don't allocate space for new style.
		/// </summary>
		/// <param name="styleInNewContext">
		/// </param>
		internal void replaceStyle(C1.Util.Styles.Style styleInNewContext) 
		{
			// The name is read before setStyle replaces m_style.
			String styleName = m_style.m_Name;
			setStyle(styleName, styleInNewContext);	
		}

		/// <summary>
		/// getStyleName - Strictly for serializer convenience, return the name
		/// of the apStyle which this particular underlying attribute is using.
		///
		/// Break encapsulation by exposing .name (must always be undefined since
		/// memory block is pass by reference now, done for efficiency)
		///
		/// Break encapsulation because the serializer probably should not see any
		/// baseChartStyle dialect, and does not.
		/// </summary>
		/// <returns>
		/// String
		/// </returns>
		internal String getStyleName() {return( m_style.m_Name ); }

		/// <summary>
		/// createNewStyleFromName - return a new style instance using the named style
		/// of this context, adding it when it does not exist yet.
		/// </summary>
		/// <param name="name">
		/// </param>
		/// <param name="inherits">
		/// </param>
		/// <returns>
		/// baseChartStyle
		/// </returns>
		internal baseChartStyle createNewStyleFromName(String name, bool inherits ) 
		{
			C1.Util.Styles.StyleContext sc = m_style.GetContext();
			C1.Util.Styles.Style newStyle = null;

			// A null name always adds a style rather than looking one up.
			if ( (name != null) && ( sc.HasStyle( name ) ) ) 
			{
				newStyle = sc.GetStyle( name );
			} 
			else 
			{
				// A new style is created with this style as its parent, so unset attributes
				// inherit from this one.
				newStyle = sc.AddStyle( name, m_style );
			}

			return new baseChartStyle( newStyle, inherits );
		}

		/// <summary>
		/// createNewStyleFromName - see overload
		/// </summary>
		/// <param name="name">
		/// </param>
		/// <returns>
		/// baseChartStyle
		/// </returns>
		internal baseChartStyle createNewStyleFromName(String name ) 
		{
			return createNewStyleFromName(name, true);
		}
		#endregion;

		#region default styles

		/// <para>
		/// Copy contents of this style into the Default Style, provide a way to turn it into
		/// the global default default style.  You could call this several times in succession
		/// such as in a file load situation.  Each time, the current contents will replace the
		/// old default style contents.
		/// 
		///
		/// If instead you want to accumulate where some styles have been specified and others
		/// have been used to contribute to the evolving default look of the chart, then use
		/// the form that accepts an accumlate parameter.
		/// </para>
		/// <param name="accumulate">
		/// </param>
		public void setAsDefaultStyle(bool accumulate) {
			String name;
			name = m_style.GetName() + defExtension;
			if( m_defaultStyle != null )
			{
				// The cached default is reused only if it is still named for this style and is
				// still its direct parent. Otherwise a fresh default is built below.
				if(
					( m_defaultStyle.GetName() == name ) 
				&&
					( m_defaultStyle.Equals( m_style.GetParent() ) ) 
				)
				{
					// Without accumulate the default is emptied first, so only the current
					// specialised attributes survive. With accumulate, earlier contributions are
					// kept and overwritten per attribute.
					if( !accumulate) 
					{
						m_defaultStyle.Clear();
					}
					m_style.ApplySpecializedAttributes( m_defaultStyle ); 
					// Attributes are cleared quietly after being moved to the parent, so the
					// effective look is unchanged and no change event fires.
					m_style.ClearQuietly();
				}
				else 
				{
					m_defaultStyle = null;
				}
			}	
		
			if( m_defaultStyle == null )
			{
				C1.Util.Styles.StyleContext sc = m_style.GetContext();
				// The new default is inserted between this style and its former parent, so
				// inheritance continues through it.
				m_defaultStyle = sc.AddStyle( name, m_style.GetParent() );
				m_style.ApplySpecializedAttributes( m_defaultStyle ); 
				// The reparenting happens after the copy so the default holds the specialisations
				// before this style is cleared.
				m_style.SetParent( m_defaultStyle, false );
				m_style.ClearQuietly();
			}
		}
		 
		/// <summary>
		/// Simpler, non-accumulating form of setAsDefaultStyle.
		/// </summary>
		public void setAsDefaultStyle() {
			setAsDefaultStyle(false);
		}
		#endregion;

		#region New-Style Gradient/Filling/Hatch Props
		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The Color Value will be set or retrieved. 
		/// </value>
		public System.Drawing.Color BackColor2 
		{
			get 
			{ 
					return ((System.Drawing.Color)m_style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.BackColor2)); 
			}

			set 
			{ 
					m_style.SetAttribute( 
						C1.Util.Styles.StyleAttributesEnum.BackColor2, 
						value); 
			}
		}

		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The C1.Util.Styles.GradientStyleEnum Value will be set or retrieved. 
		/// </value>
		public C1.Util.Styles.GradientStyleEnum GradientStyle 
		{
			get 
			{ 
					return ((C1.Util.Styles.GradientStyleEnum)m_style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.GradientStyle)); 
			}

			set 
			{ 
					m_style.SetAttribute( 
						C1.Util.Styles.StyleAttributesEnum.GradientStyle, 
						value); 
			}
		}

		/// <summary>
		///  begin wrapping the apRead style.
		///
		///  This publicly exposed property is visible externally and in the surfaces
		///  that apear below the 2D resource item and lets you manipulate the object.
		///
		///  Note that all properties are defined as 'WithEvents' so you get an event
		///  when it changes, the example of which has been added to the grid tutorial.
		/// </summary>
		/// <value>
		/// The C1.Util.Styles.HatchStyleEnum Value will be set or retrieved. 
		/// </value>
		public C1.Util.Styles.HatchStyleEnum HatchStyle 
		{
			get 
			{ 
					return ((C1.Util.Styles.HatchStyleEnum)m_style.GetAttribute(C1.Util.Styles.StyleAttributesEnum.HatchStyle)); 
			}

			set 
			{ 
					m_style.SetAttribute( 
						C1.Util.Styles.StyleAttributesEnum.HatchStyle, 
						value); 
			}
		}
		#endregion;

		#endregion;
	}

	#endregion
	#region baseSymbolDraw class

	/// <summary>
	/// Draws chart point markers of a given shape, colour and pixel size, optionally placing them
	/// through a matrix. Geometry is cached per shape and size and reused for every point.
	/// </summary>
	internal class baseSymbolDraw
	{
		private void init(SymbolShapeEnum type, Color color, int size, Matrix transform)
		{
			m_SymbolShape = type;
			m_color = color;
			m_size = size;
			m_actualSize = size;
			// The matrix is cloned so later changes by the caller do not affect this instance.
			// Dispose releases the clone.
			if(null == transform)
				m_transform = null;
			else 
				m_transform = transform.Clone();
		}

		public void Dispose()
		{
			if(null != m_transform)
			{
				m_transform.Dispose();
				m_transform = null;
			}
			if(null != m_brush)
			{
				m_brush.Dispose();
				m_brush = null;
			}
			if(null != m_pen)
			{
				m_pen.Dispose();
				m_pen = null;
			}
		}

		private Brush m_brush = null;
		private Pen m_pen = null;
		private Point[] m_points = null;

		public baseSymbolDraw()
		{
			init(SymbolShapeEnum.None, Color.Black, 0, null);
		}
		public	baseSymbolDraw( SymbolShapeEnum type, Color color, int size)
		{
			init(type, color, size, null);
		}

		public baseSymbolDraw(SymbolShapeEnum type, Color color, int size, Matrix transform)
		{
			init(type, color, size, transform);
		}

		internal int asInt(float fval) { return baseChartUtils.AsInt(fval); }
		internal int asInt(double fval) {return baseChartUtils.AsInt(fval);}

		public Color Color
		{
			get { return m_color;}
			// Pen and brush are disposed only on an actual colour change. Cached points do not
			// depend on colour and are kept.
			set 
			{
				if(!m_color.Equals(value))
				{
					if(null != m_brush)
					{
						m_brush.Dispose();
						m_brush = null;
					}

					if(null != m_pen)
					{
						m_pen.Dispose();
						m_pen = null;
					}
				}
				m_color = value;
			}
		}
		public	int	Size
		{
			get { return m_size;}
			set 
			{
				// A size change invalidates the cached geometry and the pen, but not the brush.
				if(m_size != value)
				{
					m_points = null;
					if(null != m_pen)
					{
						m_pen.Dispose();
						m_pen = null;
					}
				}
				m_size = value;
				// actualSize resets to the requested size until the next draw recomputes it for
				// the current shape.
				m_actualSize = m_size;
			}
		}
		public SymbolShapeEnum Type
		{
			get { return m_SymbolShape;}
			set 
			{
				// Each shape lays out m_points differently, so switching shape must drop the
				// cache. Otherwise, for example, a 2-point square layout would be read as a
				// 4-point diamond.
				if(m_SymbolShape != value)
					m_points = null;
				m_SymbolShape = value;
			}
		}

		public Matrix Transform
		{
			get {return m_transform;}
			set 
			{
				// Assigning a new matrix does not dispose the previous clone.
				if(null == value)
					m_transform = null;
				else
					m_transform = value.Clone();
				// The cache is cleared for consistency even though the offsets themselves are not
				// transformed.
				m_points = null;
			}
		}

		private Matrix m_transform;
		private Color m_color;
		private int m_size;
		/// <summary>
		/// These are precomputed factors so the marker geometry needs no runtime square roots.
		/// </summary>
		private const float Sqrt2 = 1.4142135f;
		private const float divSqrt2 = 0.70710677f;
		private const float Sqrt3 = 1.7320508f;
		private const float divSqrt3 = 0.57735026f;
		private const float div3 = 0.33333334f;

		private SymbolShapeEnum m_SymbolShape;
		/// <summary>
		/// This is the span in pixels of the most recently built geometry, reported through
		/// actualSize.
		/// </summary>
		private int m_actualSize;

		/// <summary>
		/// A helper function to simplify the draw calls
		/// </summary>
		/// <param name="pf"></param>
		/// <returns></returns>
		private bool drawPrep(ref PointF pf )
		{
			// None draws nothing and creates no pen or brush.
			if(SymbolShapeEnum.None == m_SymbolShape)
				return false;

			// Pen and brush are created lazily and reused across draws. The Color setter disposes
			// them when the colour changes so the next draw rebuilds them.
			if(null == m_pen)
			{
				m_pen = new Pen(m_color);
			}
			if(null == m_brush)
			{
				m_brush = new SolidBrush(m_color);
			}

			// Only the centre point is transformed. The symbol offsets stay in pixels, so a
			// scaling or rotating matrix moves markers without resizing or turning them.
			if(null != m_transform)
			{
				PointF[] pts = { pf };
				m_transform.TransformPoints(pts);
				pf = pts[0];
			}

			return true;
		}

		/// <summary>
		/// Computes the absolute values of our points
		/// </summary>
		/// <param name="p"></param>
		/// <returns></returns>
		private Point[] getAdjustedPoints( PointF p )
		{
			// Cloning keeps the cached offsets relative to the origin so they can be reused for
			// every marker position. m_points must be non-null here, so each shape builds it
			// before calling.
			Point[] ret = (Point[])(m_points.Clone());
			for(int i=0; i<ret.Length; i++)
			{
				// Rounding to the nearest pixel keeps every vertex shifted by the same integer
				// amount, so the shape does not distort between positions.
				ret[i].X += (int)( Math.Round( p.X, 0 ) );
				ret[i].Y += (int)( Math.Round( p.Y, 0 ) );
			}
			return ret;
		}

		/// <summary>
		/// Draws an oval centered at the specified point. Note that the oval
		/// may not appear centered due to muddy pixels...
		/// </summary>
		/// <param name="g"></param>
		/// <param name="p"></param>
		/// <param name="fill"></param>
		internal void drawCircle( Graphics g, PointF p, bool fill)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					// Half-extent rounds up, so an odd size keeps its full width. For size 5, amt
					// = 3, the box runs from -3 to +3 and actualSize = 7.
					int amt = ((m_size + 1) >> 1);
					// The second entry is a width and height, not a corner. getAdjustedPoints
					// would offset it like a position, so drawCircle and drawSquare add dx/dy only
					// to the first entry.
					m_points = new Point[] { new Point(-amt, -amt), new Point((amt<<1), (amt<<1))};
					// actualSize records the pixel span actually covered, which may exceed m_size
					// by one or two. It stays valid only while m_points is cached.
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				int dx = (int)( Math.Round( p.X, 0 ) );
				int dy = (int)( Math.Round( p.Y, 0 ) );

				g.DrawEllipse(m_pen, m_points[0].X + dx, m_points[0].Y + dy, m_points[1].X, m_points[1].Y);
				if(fill)
					g.FillEllipse(m_brush, m_points[0].X + dx, m_points[0].Y + dy, m_points[1].X, m_points[1].Y);
			}
		}

		internal void drawSquare(Graphics g, PointF p, bool fill)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt;
					amt = ((m_size + 1) >> 1);
					m_points = new Point[]{new Point(-amt, -amt), new Point((amt<<1), (amt<<1))};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				int dx = (int)( Math.Round( p.X, 0 ) );
				int dy = (int)( Math.Round( p.Y, 0 ) );

				g.DrawRectangle(m_pen, m_points[0].X + dx, m_points[0].Y + dy, m_points[1].X, m_points[1].Y);
				if(fill)
					g.FillRectangle(m_brush, m_points[0].X + dx, m_points[0].Y + dy, m_points[1].X, m_points[1].Y);
			}
		}
		internal void drawDiamond(Graphics g, PointF p, bool fill)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt;
				
					amt = ((m_size + 1) >> 1);
					m_points = new Point[]{new Point(0, -amt), new Point(amt, 0), new Point(0, amt), new Point(-amt, 0)};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				Point[] pts = getAdjustedPoints( p );

				g.DrawPolygon(m_pen, pts);
				if(fill)
					g.FillPolygon(m_brush, pts);
			}
		}
		internal void drawVerticalLine(Graphics g, PointF p)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt;
				
					amt = ((m_size + 1) >> 1);
					m_points = new Point[]{new Point(0, -amt), new Point(0, amt)};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				Point[] pts = getAdjustedPoints( p );
				
				CFGraphics.DrawLines(g, m_pen, pts);
			}
		}
		internal void drawHorizontalLine(Graphics g, PointF p)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt;
				
					amt = ((m_size + 1) >> 1);
					m_points = new Point[]{new Point(-amt, 0), new Point(amt, 0)};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				Point[] pts = getAdjustedPoints( p );
				
				CFGraphics.DrawLines(g, m_pen, pts);
			}
		}
		internal void drawCross(Graphics g, PointF p)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt;
				
					amt = ((m_size + 1) >> 1);
					m_points = new Point[]{new Point(-amt, 0), 
						new Point(amt, 0),
						new Point(0, -amt),
						new Point(0, amt)
						};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				Point[] pts = getAdjustedPoints( p );
				
				CFGraphics.DrawLine(g, m_pen, pts[0], pts[1]);
				CFGraphics.DrawLine(g, m_pen, pts[2], pts[3]);
			}
		}
		internal void drawDiagCross(Graphics g, PointF p)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt;
				
					// Offsets are scaled by 1/sqrt2 so each diagonal arm has about the same length
					// as a straight cross arm. For size 9: amt = (int)(5 * 0.707) = 3, and
					// actualSize = 7 rather than 11.
					amt = (int)( ( (m_size + 1) >> 1) * divSqrt2);
					m_points = new Point[]{new Point(-amt, -amt), 
						new Point(amt, amt),
						new Point(-amt, amt),
						new Point(amt, -amt)
					};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				Point[] pts = getAdjustedPoints( p );
				
				CFGraphics.DrawLine(g, m_pen, pts[0], pts[1]);
				CFGraphics.DrawLine(g, m_pen, pts[2], pts[3]);
			}
		}
		internal void drawStar(Graphics g, PointF p)
		{
			if(drawPrep(ref p))
			{
				if(null == m_points)
				{
					int amt = ((m_size + 1) >> 1);
					// The diagonal arms of the star use the same 1/sqrt2 scaling so all eight
					// spokes reach roughly the same radius. actualSize still reflects the straight
					// arms.
					int rt2 = asInt( amt * divSqrt2 );

					m_points = new Point[]{new Point(-amt, 0), 
						new Point(amt, 0),
						new Point(0, -amt),
						new Point(0, amt),
						new Point(-rt2, -rt2),
						new Point(rt2, rt2),
						new Point(-rt2, rt2),
						new Point(rt2, -rt2)
					};
					m_actualSize = 2 * amt + 1;
				}

				// draw it in pixel coords
				Point[] pts = getAdjustedPoints( p );
				
				CFGraphics.DrawLine(g, m_pen, pts[0], pts[1]);
				CFGraphics.DrawLine(g, m_pen, pts[2], pts[3]);
				CFGraphics.DrawLine(g, m_pen, pts[4], pts[5]);
				CFGraphics.DrawLine(g, m_pen, pts[6], pts[7]);
			}
		}
		internal void drawTriangle(Graphics g, PointF p, bool fill, bool inverted)
		{
			if(drawPrep(ref p))
			{
				Point[] pts;
				if(null == m_points)
				{
					// we want to make our triangles the same overall size as a square, but the
					// base and height are different... 
					// m_size*Sqrt3 / 3 is the height of the triangle of size m_size
					// m_size / 3 is half the base       
					int amt	= (asInt( m_size * div3 + 0.5 ));
					// m_points is cached on first use and only cleared when Size, Type or
					// Transform change, so the inverted flag is baked in at that moment. The Type
					// setter clears the cache when switching between Tri and InvertedTri, but a
					// direct drawTriangle call with a different inverted value reuses the old
					// orientation. Worked numbers for size 12: amt = asInt(12 * 0.333 + 0.5) = 4
					// and rt3 = asInt(12 * 0.577 + 0.5) = 7.
					int rt3	= (asInt( m_size * divSqrt3 + 0.5 ));
					if(inverted)
						amt = -amt;
				
					// Apex sits at -2*amt and the base at +amt, so the centroid lands on the
					// marker point. Negating amt flips the triangle upside down. For size 12 the
					// vertices are (0,-8), (7,4) and (-7,4).
					m_points = new Point[]{new Point(0, -(amt+amt)), new Point(rt3, amt), new Point(-rt3, amt)};
					// For an inverted triangle amt is negative here, so its magnitude is used.
					m_actualSize = 3 * Math.Abs(amt) + 1;
				}

				// draw it in pixel coords
				pts = getAdjustedPoints( p );

				g.DrawPolygon(m_pen, pts);
				if(fill)
					g.FillPolygon(m_brush, pts);
			}
		}

		internal int actualSize {get {return (m_actualSize);}}

		/// <summary>
		/// Draws the symbol centered at the specified point using the parameters
		/// of the current class
		/// </summary>
		/// <param name="g"></param>
		/// <param name="pf"></param>
		public void Draw(Graphics g, PointF pf)
		{
			// Unlisted shapes, including None, draw nothing.
			switch(m_SymbolShape)
			{
				case SymbolShapeEnum.Box:
					drawSquare(g, pf, true);
					break;

				case SymbolShapeEnum.Dot:
					drawCircle(g, pf, true);
					break;

				case SymbolShapeEnum.Circle:
					drawCircle(g, pf, false);
					break;

				case SymbolShapeEnum.Tri:
					drawTriangle(g, pf, true, false);
					break;

				case SymbolShapeEnum.InvertedTri:
					drawTriangle(g, pf, true, true);
					break;

				case SymbolShapeEnum.OpenTri:
					drawTriangle(g, pf, false, false);
					break;

				case SymbolShapeEnum.OpenInvertedTri:
					drawTriangle(g, pf, false, true);
					break;

				case SymbolShapeEnum.Square:
					drawSquare(g, pf, false);
					break;

				case SymbolShapeEnum.Star:
					drawStar(g, pf);
					break;
		
				case SymbolShapeEnum.OpenDiamond:
					drawDiamond(g, pf, false);
					break;
				case SymbolShapeEnum.Diamond:
					drawDiamond(g, pf, true);
					break;

				case SymbolShapeEnum.VerticalLine:
					drawVerticalLine(g, pf);
					break;
				case SymbolShapeEnum.HorizontalLine:
					drawHorizontalLine(g, pf);
					break;

				case SymbolShapeEnum.Cross:
					drawCross(g, pf);
					break;

				case SymbolShapeEnum.DiagCross:
					drawDiagCross(g, pf);
					break;
			}
		}

		public void Draw(Graphics g, Point p)
		{
			// The integer overload forwards so that the transform and rounding logic lives in one
			// place.
			PointF pf = new PointF(p.X, p.Y);
			this.Draw(g, pf);
		}
	}
	#endregion
}
