using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel.Design;
using System.Security.Permissions;
using System.Reflection;


namespace InTheHand.Windows.Forms
{
    /// <summary>
    /// Provides a list of stored documents. 
    /// </summary>
    [DefaultProperty("Filter"), ToolboxItemFilter("NETCF", ToolboxItemFilterType.Require), DefaultEvent("ItemActivate")]
    public class DocumentList : System.Windows.Forms.Control
    {

        // designer init
        /// <summary>
        /// Default constructor.
        /// </summary>
        public DocumentList()
        {
            // These defaults match the preview bitmap, 240 by 268, placed at the top-left of the
            // form.
            Top        = 0;
            Left       = 0;
            Width      = 240;
            Height     = 268;
        }

        /// <summary>
        /// The filter holds description and pattern pairs separated by '|'; the default is a single
        /// pair matching every file.
        /// </summary>
        private string m_filter = "All Files|*.*";
        /// <summary>
        /// DocumentList filter value.
        /// </summary>
        [DefaultValue("All Files|*.*")]
        public string Filter
        {
            get
            {
                return m_filter;
            }
            set
            {
                m_filter = value;
            }
        }

        /// <summary>
        /// The default of 1 goes with the single pair in the default filter.
        /// </summary>
        private int m_filterindex = 1;
        /// <summary>
        /// DocumentList FilterIndex value.
        /// </summary>
        [DefaultValue(1)]
        public int FilterIndex
        {
            get
            {
                return m_filterindex;
            }
            set
            {
                m_filterindex = value;
            }
        }

        /// <summary>
        /// Occurs when an item is activated.
        /// </summary>
        [Category("Action"), Description("Occurs when an item is activated.")]
        public event EventHandler ItemActivate;

        /// <summary>
        /// Occurs whenever the <see cref="SelectedIndex"/> property for this DocumentList changes.
        /// </summary>
        [Description("Occurs whenever the 'SelectedIndex' property for this DocumentList changes."), Category("Behaviour")]
        public event EventHandler SelectedIndexChanged;

        /// <summary>
        /// Draws a preview of the DocumentList.
        /// </summary>
        [Browsable(false)]
        protected override void OnPaint(PaintEventArgs e)
        {
            // The resource name must match the embedded bitmap's manifest name exactly; if it does
            // not, no stream is found and the preview cannot be built.
            using (System.IO.Stream previewStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("InTheHand.Windows.Forms.Preview.bmp"))
            using (Bitmap BMP = new Bitmap(previewStream))
            {
                // The drawn area is 240 by 268, the same as the size set in the constructor, so a
                // control at its default size shows the whole preview.
                e.Graphics.DrawImageUnscaled(BMP, 0, 0, 240, 268);
            }
            e.Graphics.Dispose();
            e.Dispose();
        }

        // resize
        /// <summary>
        /// Re-Size method
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            // Left and Width are pinned here as well as in the constructor, so any resize in the
            // designer snaps back to the full 240-pixel width at the left edge. Assigning the
            // value the control already has changes nothing, so this does not keep raising resize.
            Left = 0;
            Width       = 240;


            // Only height may be changed by the user, but never below 60 pixels; larger heights
            // are kept as set.
            if (Height < 60)
            {
                Height = 60;
            }

            // The base call comes after the corrections, so it runs with the adjusted bounds.
            base.OnResize(e);
        }

        // move
        /// <summary>
        /// Move method
        /// </summary>
        protected override void OnMove(EventArgs e)
        {
            // Only the horizontal position is pinned; Top stays free, so the control can still be
            // moved up and down.
            Left            = 0;
            base.OnMove(e);
        }

        // inheritable events and browsable false.


        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler Click;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler Paint;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler Validated;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler Validating;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler KeyPress;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler Resize;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler MouseDown;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler MouseUp;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler MouseMove;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler TextChanged;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler ParentChanged;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler EnabledChanged;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler GotFocus;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        public new event EventHandler LostFocus;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        private new ContextMenu ContextMenu;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        private new Font Font;

        /// <summary>
        /// non-browsable
        /// </summary>
        [Browsable(false)]
        private new string Text;
    }


}
