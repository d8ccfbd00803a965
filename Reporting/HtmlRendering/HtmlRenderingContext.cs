/*
 * Holds the state shared while rendering HTML: a writer the caller assigns, a stream-creation
 * callback and device-info table given at construction, and a style manager made on first use. The
 * constructor registers the built-in renderers before it stores its two arguments.
 */
using System.Web;
using System.Web.UI;
using System.Collections;
using Telerik.Reporting;

namespace Telerik.Reporting.HtmlRendering
{
    internal class HtmlRenderingContext : RenderingContext
    {
        /// <summary>
        /// Nothing assigns this here, so it stays null until a caller sets HtmlWriter.
        /// </summary>
        private HtmlWriter htmlWriter;
        public HtmlWriter HtmlWriter
        {
            get
            {
                return this.htmlWriter;
            }
            set
            {
                this.htmlWriter = value;
            }
        }

        /// <summary>
        /// Set only by the constructor, since the property below has no setter.
        /// </summary>
        CreateAndRegisterStream createAndRegisterStreamCallback;
        public CreateAndRegisterStream CreateAndRegisterStreamCallback
        {
            get
            {
                return this.createAndRegisterStreamCallback;
            }
        }

        Hashtable deviceInfo;

        StyleManager styleManager;
        public StyleManager StyleManager
        {
            get
            {
                // Created on the first read, and the same instance is returned on every later
                // read.
                if (null == this.styleManager)
                {
                    this.styleManager = new StyleManager();
                }
                return this.styleManager;
            }
        }

        /// <summary>
        /// Returns the table passed to the constructor itself, so entries added by one reader are
        /// seen by all others.
        /// </summary>
        public Hashtable DeviceInfo
        {
            get { return this.deviceInfo; }
        }

        /// <summary>
        /// Built-in renderers are registered by exact section and item type. Other types fall back
        /// to the closest registered base or the NeedRenderer event.
        /// </summary>
        public HtmlRenderingContext(CreateAndRegisterStream createAndRegisterStreamCallback, Hashtable deviceInfo)
        {
            this.RegisterRenderer(typeof(Telerik.Reporting.PageHeaderSection), new HtmlRendering.PageHeaderRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.PageFooterSection), new HtmlRendering.PageFooterRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.DetailSection), new HtmlRendering.DetailRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.GroupHeaderSection), new HtmlRendering.GroupHeaderRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.GroupFooterSection), new HtmlRendering.GroupFooterRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.ReportHeaderSection), new HtmlRendering.ReportHeaderRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.ReportFooterSection), new HtmlRendering.ReportFooterRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.TextBox), new HtmlRendering.TextboxRenderer());
            this.RegisterRenderer(typeof(Telerik.Reporting.PictureBox), new HtmlRendering.ImageRenderer());

            // Neither argument is checked, so a null callback or table is stored as given.
            this.createAndRegisterStreamCallback = createAndRegisterStreamCallback;
            this.deviceInfo = deviceInfo;
        }
    }
}
