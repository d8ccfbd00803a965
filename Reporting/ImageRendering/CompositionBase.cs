/*
 * Tracks where report content goes on output pages and maps it there. Content is laid out in one
 * coordinate space and sliced into vertical bands of client height. Each band is split into
 * horizontal pages of usable-area width, and each page body into side-by-side columns, with page
 * header and footer heights read from the report. NewVerticalPage starts a band,
 * SetCalculatedWidth sets how many horizontal pages it needs, and NextHorizontalPage walks them,
 * moving to the next column or a new physical page. Each move refreshes the usable area, the
 * canvas clip and the cached offset that PointToPhysicalPage adds to every coordinate.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using Telerik.Reporting.Interfaces.Rendering;

namespace Telerik.Reporting.ImageRendering
{
	/// <summary>
	/// Provides for page rendering.
	/// </summary>
	/// <remarks>
	/// Each Composition instance is a physical page.
	/// If bodyWidth greater than physical page width, the implementation of the class is
	/// responsible for creating vertical page sequences (return n Body physical pages in this case).
	/// The Composition class provides all calculations for rendering, i.e. rendering == Composition - all other composition
	/// responsibilities relates to stream adapting (meta file, emf, bitmaps or other)
	/// </remarks>
	abstract class CompositionBase : IDisposable
	{	
		public void Dispose()
		{
			this.Dispose(true);
			System.GC.SuppressFinalize(this);
		}
		~CompositionBase()
		{
			Dispose(false);
		}
		/// <summary>
		/// The base holds nothing to release; subclasses override this to free their resources.
		/// </summary>
		protected virtual void Dispose(bool disposing) { }

		internal enum PageArea
		{
			Header,
			Body,
			Footer
		}

		internal enum Orientation
		{
			Horizontal,
			Vertical
		}

		/// <summary>
		/// Current canvas.
		/// </summary>
		/// <remarks>
		/// Getter is internally used by CompositionBase methods
		/// </remarks>
		protected CanvasBase canvas;
		/// <summary>
		/// Gets the Canvas for the render page operation
		/// </summary>
		internal CanvasBase Canvas { get { return canvas; } }

		protected ContextSettings context;
		internal ContextSettings Context { get { return context; } }

		protected CreateStream createStreamCallback;

		protected Stream outputStream;

		private int pageNumber = 0;
		internal int PageNumber { get { return pageNumber; } }

		private int pageCount = 0;
		internal int PageCount { get { return pageCount; } set { pageCount = value; } }

		private RectangleF usableArea = new RectangleF();

		private float currentLeft = 0;
		internal float CurrentLeft { get { return currentLeft; } }
		internal float CurrentRight { get { return CurrentLeft + CurrentWidth; } }

		private float currentTop = 0;
		internal float CurrentTop { get { return currentTop; } set { currentTop = value; } }

		private float currentBottom = 0;
		internal float CurrentBottom { get { return currentBottom; } }

		internal float CurrentWidth
		{
			get 
			{ 
				if(PageArea.Body == currentPageArea) //body
				{
					return GetColumnWidth();
				}
				else //header or footer
				{
					return context.ClientWidth;
				}
			}
		}

		internal float CurrentHeight
		{
			get { return 
					(PageArea.Body == currentPageArea) ? 
					(context.ClientHeight - headerHeight - footerHeight) 
							: context.ClientHeight; }
		}

		private PageArea currentPageArea = PageArea.Body;
		internal PageArea CurrentPageArea
		{
			get { return currentPageArea; }
			set { currentPageArea = value; InitCurrentUsableArea(); }
		}
		#region composition/columns functionality
		int horizontalPageCount = 0;

		private int horizontalPageIndex = -1;

		/// <summary>
		/// Starts at Int32.MaxValue so the first NextUsableArea counts as past the last column,
		/// resets to column 0 and opens a new physical page.
		/// </summary>
		protected int currentColumnIndex = Int32.MaxValue;

		/// <summary>
		/// headerHeight and footerHeight are the margins on the current page: NextHorizontalPage
		/// sets them from pageHeaderHeight and pageFooterHeight, and NewVerticalPage and Reset zero
		/// them.
		/// </summary>
		float headerHeight = 0;
		float footerHeight = 0;
		float pageHeaderHeight = 0;
		float pageFooterHeight = 0;

		/// <summary>
		/// True on the last column, and also before the first page while the index is still
		/// Int32.MaxValue.
		/// </summary>
		internal bool EndOfPhysicalPage
		{
			get { return currentColumnIndex >= context.ColumnCount - 1; }
		}
		#endregion		
		#region GDI+
		protected Bitmap bits;
		protected Graphics bitsGraphics;
		#endregion
		#region virtual page to physical page.
		protected bool graphicsStreamed = true;
		internal bool GraphicsStreamed { set { graphicsStreamed = value; } }
		#endregion

		/// <summary>
		/// Computed once per usable area and cached; InitCurrentUsableArea clears the cache
		/// whenever the area changes. In the body, X moves left by one usable-area width per
		/// horizontal page: with a width of 301, a left of 48 and horizontal page 1, X is -253.
		/// Header and footer use CurrentLeft instead, and Y places content below the top margin,
		/// plus the header in the body.
		/// </summary>
		private PointF PhysicalPageOffset
		{
			get 
			{
				if (this.physicalPageOffset.IsEmpty)
				{
					PointF offset = new PointF();
					if (PageArea.Body == this.currentPageArea) //body
					{
						offset.X = -this.horizontalPageIndex*this.usableArea.Width + this.usableArea.Left;
						offset.Y = -this.CurrentTop + this.headerHeight + this.context.MarginTop;
					}
					else //header or footer
					{
						offset.X = -this.CurrentLeft + this.usableArea.Left;
						offset.Y = -this.CurrentTop + this.context.MarginTop;
					}
					this.physicalPageOffset = offset;
				}
				return this.physicalPageOffset;
			}
		}

		/// <summary>
		/// Translate calculated page co-ordinates to printing co-ordinates
		/// </summary>
		/// <remarks>
		/// Calculate page print offsets and use Region.Translate to get physical page layout
		/// </remarks>
		internal Region RegionToPhysicalPage(Region rgn)
		{
			// Works on a clone, so the caller's region is left untouched.
			PointF offset = this.PhysicalPageOffset;
			Region physicalPageRegion = rgn.Clone();
			physicalPageRegion.Translate(offset.X, offset.Y);
			return physicalPageRegion;
		}


		internal RectangleF RectangleToPhysicalPage(RectangleF rect)
		{
			// Only the location is shifted; the size is unchanged.
			return new RectangleF(this.PointToPhysicalPage(rect.Location), rect.Size);
		}

		internal PointF PointToPhysicalPage(PointF pt)
		{
			PointF offset = this.PhysicalPageOffset;
			return new PointF(pt.X + offset.X, pt.Y + offset.Y);
		}

		protected bool pageEmpty = true;

		/// <summary>
		/// Reads columns, device info and page section heights from the report; creating the canvas
		/// is left to the subclass.
		/// </summary>
		protected CompositionBase(RendererFormat rendererFormat, Telerik.Reporting.Report report, System.Collections.Hashtable deviceInfo, CreateStream createStreamCallback)
		{
			this.createStreamCallback = createStreamCallback;
			CreateContext(rendererFormat, report, deviceInfo);
			InitReportPage( report );
		}

		/// <summary>
		/// a virtual page has been generated, so we can reset the state and reuse the composition
		/// </summary>
		internal virtual void Reset()
		{
			pageNumber = 0;
			currentColumnIndex = Int32.MaxValue;
			horizontalPageCount = 0;
			horizontalPageIndex = -1;
			currentTop = 0;
			currentLeft = 0;
			currentBottom = 0;
			headerHeight = 0;
			footerHeight = 0;
		}

		/// <summary>
		/// Called after usable area content has been rendered
		/// </summary>
		internal void SetCalculatedWidth(float calculatedMaximum)
		{
			// Rounds up to whole usable-area widths: with a width of 100, a maximum of 250 gives 2
			// plus (int)(0.5 + 0.9999), which is 3 pages, while 200 gives exactly 2. A zero or
			// negative maximum still yields one page.
			if(calculatedMaximum > 0) //= rectangle is rendered
				horizontalPageCount = (int)(calculatedMaximum / usableArea.Width) + (int)((calculatedMaximum % usableArea.Width) / usableArea.Width + .9999);
			else //no data
				horizontalPageCount = 1;
		}


		/// <summary>
		/// Requires canvas.Graphics to be set; sets pixel units with default compositing, smoothing
		/// and text hints.
		/// </summary>
		protected void SetGraphicsProperties()
		{
			this.canvas.Graphics.CompositingMode = CompositingMode.SourceOver;
			this.canvas.Graphics.PageUnit = GraphicsUnit.Pixel;
			this.canvas.Graphics.PixelOffsetMode = PixelOffsetMode.Default;
			this.canvas.Graphics.SmoothingMode = SmoothingMode.Default;
			this.canvas.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault;
		}
		/// <summary>
		/// A 2 by 2 bitmap at the context DPI gives a Graphics with that resolution without
		/// allocating a full page.
		/// </summary>
		protected void CreateBitsGraphics()
		{
			bits = new Bitmap(2, 2);
			bits.SetResolution(context.DpiX, context.DpiY);
			bitsGraphics = Graphics.FromImage(bits);
		}

		/// <summary>
		/// Starts a new band at the previous bottom. The index of -1 makes the next
		/// NextHorizontalPage begin at horizontal page 0, and the count of 1 holds until
		/// SetCalculatedWidth changes it.
		/// </summary>
		internal virtual void NewVerticalPage()
		{
			horizontalPageCount = 1;
			horizontalPageIndex = -1;
			currentLeft = 0;
			currentTop = currentBottom;
			currentBottom = currentTop + context.ClientHeight;

			this.headerHeight = 0;
			this.footerHeight = 0;       
		}

		internal virtual bool NextHorizontalPage()
		{
			// With a count of 3, calls move through indices 0, 1 and 2, and the fourth call
			// returns false without changing any state.
			if (horizontalPageIndex >= horizontalPageCount - 1)
				return false;

			horizontalPageIndex++;
			if (horizontalPageIndex > 0)
			{
				// Shifts by the width of whichever area is current at this moment, which is the
				// column width when the body is current.
				currentLeft += CurrentWidth;
			}

			// Printing area is horizontally divided into three parts - PageHead, Body, PageFooter
			SetPageHeaderFooterMargins(pageHeaderHeight, pageFooterHeight); 

			// Body section is vertically divided into columns
			NextUsableArea();

			return true;
		}

		/// <summary>
		/// Also moves currentBottom up so the body band ends above the footer: a top of 0, client
		/// height 1000, header 50 and footer 30 give a bottom of 920.
		/// </summary>
		private void SetPageHeaderFooterMargins(float headerHeight, float footerHeight)
		{
			this.headerHeight = headerHeight;
			this.footerHeight = footerHeight;
			// Body section
			currentBottom = currentTop + context.ClientHeight - headerHeight - footerHeight;
		}

		private void NextUsableArea()
		{
			// Past the last column this wraps to column 0 and opens a new physical page; otherwise
			// it advances one column on the same page. Setting CurrentPageArea afterwards rebuilds
			// the usable area for the new column.
			if (currentColumnIndex >= context.ColumnCount-1)
			{
				currentColumnIndex = 0;
				this.NewPhysicalPage();
			}
			else
			{
				currentColumnIndex++;
			}
			CurrentPageArea = PageArea.Body;
		}

		private void InitCurrentUsableArea()
		{
			if (PageArea.Header == currentPageArea)
			{
				// Header and footer span the full client width at the top and bottom of the client
				// area.
				usableArea = new RectangleF(context.MarginLeft, context.MarginTop, context.ClientWidth, pageHeaderHeight);
				currentBottom = currentTop + context.ClientHeight;
			}
			else if (PageArea.Footer == currentPageArea)
			{
				usableArea = new RectangleF(context.MarginLeft, context.MarginTop+context.ClientHeight-pageFooterHeight, context.ClientWidth, pageFooterHeight);
				currentBottom = currentTop + context.ClientHeight;
			}
			else
			{
				float columnWidth = GetColumnWidth();
				// Columns are laid side by side from the left margin: with client width 600,
				// spacing 20 and 3 columns, each is 186.67 wide and column 2 starts 413.33 right
				// of the margin.
				float horizontalPrintingOffset = columnWidth * currentColumnIndex + context.ColumnSpacing* currentColumnIndex + context.MarginLeft;
				RectangleF area = new RectangleF( horizontalPrintingOffset,
											context.MarginTop + headerHeight,
											columnWidth,
											context.ClientHeight - pageHeaderHeight - pageFooterHeight);
				// The area grows by one unit each way, which also enlarges the clip and the width
				// used for horizontal offsets.
				area.Width += 1;
				area.Height += 1;
				usableArea = area;
				currentBottom = currentTop + context.ClientHeight - pageFooterHeight - pageHeaderHeight;
			}
			// The clip and the offset must follow every area change, so both are refreshed here.
			canvas.DrawingArea = usableArea;
			this.physicalPageOffset = PointF.Empty;
		}

		protected virtual void NewPhysicalPage()
		{
			// A new page counts as unsaved and empty until MarkPageNonEmpty is called.
			pageNumber++;
			this.pageSaved = false;
			pageEmpty = true;
		}

		internal void MarkPageNonEmpty()
		{
			pageEmpty = false;
		}

		internal virtual void End()
		{
			// Sends the last page with force only if it has not already been sent.
			if(!this.pageSaved)
				this.SendPhysicalPages(true);
		}
		
		protected bool pageSaved = false;

		internal void SendPhysicalPages()
		{
			SendPhysicalPages(false);
		}
		protected virtual void SendPhysicalPages(bool force)
		{
			// Without force this returns while the column index lies within 0 to ColumnCount - 1;
			// force skips that check.
			if(!force && currentColumnIndex <= context.ColumnCount - 1)
				return;

			// The Graphics is disposed only for a page that was drawn on, but the reference is
			// cleared either way.
			if (!this.pageEmpty)
			{
				canvas.Graphics.Dispose();
			}
			canvas.Graphics = null;
			this.pageSaved = true;
		}


		private PointF physicalPageOffset = PointF.Empty;


		/// <summary>
		/// Checks whether a page area (carried by Measurement) overlaps the Current visible area
		/// </summary>
		/// <remarks>
		/// Measurement.VerticalPosition provides Placement (area relative to the Current area)
		/// </remarks>
		internal bool HitsCurrentPage( Measurement measurements )
		{
			// Anything other than entirely above or entirely below counts as a hit, so partial
			// overlaps are drawn.
			Measurement.Placement p = measurements.VerticalPosition( this );
			if (p != Measurement.Placement.Above && p != Measurement.Placement.Below)
			{
				return true;
			}
			return false;
		}

		float GetColumnWidth()
		{
			float bodyWidth = context.ClientWidth;
			float columnSpacing = context.ColumnSpacing;
			int columnCount = context.ColumnCount;
			// Spacing sits only between columns: 500 wide with spacing 20 and 2 columns gives (500
			// - 20) / 2 = 240.
			return  (bodyWidth - columnSpacing * (columnCount - 1)) / columnCount;
		}

		#region Context
		private void CreateContext(RendererFormat rendererFormat, Telerik.Reporting.Report report, Hashtable deviceInfo)
		{
			context = new ContextSettings(rendererFormat);
			int columnCount = 1;
			float columnSpacing = 0f;

			// Without a detail section the page has one column and no spacing; the spacing is
			// taken in pixels.
			Telerik.Reporting.DetailSection detail = (Telerik.Reporting.DetailSection)report.Items.FindItem(typeof(Telerik.Reporting.DetailSection));
			if (null != detail)
			{
				columnCount = detail.ColumnCount;
				columnSpacing = detail.ColumnSpacing.FPixels;
			}

			context.DeviceInfo = deviceInfo;
			context.InitReportPage( report, columnCount, columnSpacing );
		}

		private void InitReportPage(Telerik.Reporting.Report report)
		{
			// A missing page header or footer leaves its height at 0.
			Telerik.Reporting.PageSection section = (Telerik.Reporting.PageSection)report.Items.FindItem(typeof(PageHeaderSection));
			if (null != section)
			{
				pageHeaderHeight = section.Height.FPixels;
			}
			section = (Telerik.Reporting.PageSection)report.Items.FindItem(typeof(PageFooterSection));
			if (null != section)
			{
				pageFooterHeight = section.Height.FPixels;
			}
		}
		#endregion

	}
}
