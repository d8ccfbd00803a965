/*
 * Holds the page settings, page style and optional handler used during a rendering pass, and sends
 * each report item to the renderer that the inherited RenderingManager finds for its runtime type.
 * Page starts and ends are passed on to the handler when one is set.
 */
using System;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.HtmlRendering
{
    public abstract class RenderingContext : RenderingManager, IDisposable
    {
        #region fields

        IRenderingHandler renderingHandler;        
        PageSettings pageSettings;
        Style pageStyle;

        #endregion

        #region IDispose

        /// <summary>
        /// The finalizer calls Dispose(false) and Dispose calls Dispose(true); either way only the
        /// handler reference is dropped, and Dispose also suppresses finalization.
        /// </summary>
        ~RenderingContext()
        {
            this.Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);

            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            renderingHandler = null;
        }

        #endregion
        
        #region properties

        internal IRenderingHandler RenderingHandler
        {
            get
            {
                return this.renderingHandler;
            }
            set
            {
                this.renderingHandler = value;
            }
        }

        public PageSettings PageSettings
        {
            get
            {
                return pageSettings;
            }
            set
            {
                this.pageSettings = value;
            }
        }

        public Style PageStyle
        {
            get
            {
                return pageStyle;
            }
            set
            {
                pageStyle = value;
            }
        }

        #endregion

        /// <summary>
        /// Both page settings and page style must be set first, otherwise InvalidOperationException
        /// is thrown before the handler hears of the page.
        /// </summary>
        protected virtual void NewPage()
        {
            if (null == this.pageSettings)
            {
                throw new InvalidOperationException("No Page Settings");
            }

            if (null == this.pageStyle)
            {
                throw new InvalidOperationException("No Page Style");
            }

            this.OnNewPage();
        }

        protected virtual void EndPage()
        {
            this.OnEndPage();
        }

        /// <summary>
        /// An item whose type and base types have no renderer, and for which NeedRenderer supplies
        /// none, is skipped silently.
        /// </summary>
        public virtual void Render(ReportItemBase item)
        {
            IReportItemRender renderer = GetRegisteredRenderer(item.GetType());
            if (null != renderer)
            {
                renderer.Render(item, this);
            }
        }

        /// <summary>
        /// Does nothing without a handler; OnEndPage behaves the same.
        /// </summary>
        protected virtual void OnNewPage()
        {
            if (null != this.renderingHandler)
            {
                this.renderingHandler.OnNewPage();
            }
        }

        protected virtual void OnEndPage()
        {
            if (null != this.renderingHandler)
            {
                this.renderingHandler.OnEndPage();
            }
        }
    }
}
