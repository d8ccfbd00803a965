/*
 * Turns a processed report into one HTML page covering a page range taken from the device info.
 * HtmlReport lazily builds a rendering context over the stream callback and a page processor. It
 * stores that processor in the device info table, so later renders that share the same table reuse
 * it. It then asks the processor for the pages, appends a PageInfo script and writes the page.
 */
using System;
using System.Collections;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.Processing;
using Telerik.Reporting.Interfaces.Rendering;
using Drawing2D = System.Drawing.Drawing2D;
using System.Web;
using System.Web.UI;

namespace Telerik.Reporting.HtmlRendering
{
    internal class HtmlReport
    {
        #region Nested class Keys

        /// <summary>
        /// Keys that are read from or written to the device info table.
        /// </summary>
        class Keys
        {
            public static readonly string StartPage = "StartPage";
            public static readonly string EndPage = "EndPage";
            public static readonly string ReportProcessor = "HtmlProcessor";
        }

        #endregion

        private Report report;
        private Hashtable deviceInfo;
        private CreateStream createStreamCallback;
        private HtmlRenderingContext htmlRenderingContext;
        private HtmlReportProcessor htmlProcessor;

        public HtmlReport( Report report, Hashtable renderingContext, Hashtable deviceInfo, CreateStream createStreamCallback )
        {
            this.report = report;
            // A null device info becomes an empty table, so the lookups and the processor cache
            // below need no null checks.
            this.deviceInfo = ( deviceInfo == null ) ? new Hashtable() : deviceInfo;
            this.createStreamCallback = createStreamCallback;
        }

        HtmlRenderingContext HtmlRenderingContext
        {
            get
            {
                if( htmlRenderingContext == null )
                {
                    htmlRenderingContext = new HtmlRenderingContext( createStreamCallback.Invoke, deviceInfo );
                }
                return htmlRenderingContext;
            }
        }

        HtmlReportProcessor HtmlProcessor
        {
            get
            {
                if( null == htmlProcessor )
                {
                    // The first render stores its processor under the HtmlProcessor key; a later
                    // HtmlReport given the same table takes that instance instead of building a
                    // new one.
                    if( null == deviceInfo[Keys.ReportProcessor] )
                    {
                        htmlProcessor = new HtmlReportProcessor( report, HtmlRenderingContext );
                        deviceInfo[Keys.ReportProcessor] = htmlProcessor;
                    }
                    else
                    {
                        htmlProcessor = (HtmlReportProcessor)deviceInfo[Keys.ReportProcessor];
                    }
                }
                return htmlProcessor;
            }
        }

        public void Render( HtmlTextWriter writer )
        {
            // Both bounds fall back to 0 when the key is missing or its value is not a number.
            int startPage = GetInt( deviceInfo, Keys.StartPage, 0 );
            int endPage = GetInt( deviceInfo, Keys.EndPage, 0 );
            HtmlPage page = this.HtmlProcessor.ProcessPages( startPage,endPage );
            // Writes the caller's PageNumber value as given, next to the total page count the
            // processor holds, e.g. var PageInfo = [2, 5];.
            string pageInfo = string.Format( "var PageInfo = [{0}, {1}];", deviceInfo["PageNumber"],this.HtmlProcessor.Pages.Count );
            page.Scripts.Add( pageInfo );
            page.Render( writer, this.HtmlRenderingContext );
        }

        #region Utilities

        /// <summary>
        /// Accepts a boxed int or a string that Int32.TryParse can read: "7" gives 7, while "7.5",
        /// a double or a missing key give defaultValue.
        /// </summary>
        private static int GetInt( Hashtable deviceInfo, string key, int defaultValue )
        {
            object value;
            if( null != deviceInfo )
            {
                value = deviceInfo[key];
                if( value is int )
                {
                    return (int)value;
                }
                if( value is string )
                {
                    int result;
                    if( Int32.TryParse( (string)value, out result ) )
                    {
                        return result;
                    }
                }
            }
            return defaultValue;
        }

        #endregion
    }
}
