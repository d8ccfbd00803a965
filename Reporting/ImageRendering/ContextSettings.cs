/*
 * Holds the page geometry and output options for one rendering run. InitReportPage takes page
 * size, margins and column layout in pixels from the report's PageSettings. Assigning DeviceInfo
 * reads output format, DPI and page range from a hashtable, falling back to defaults. The
 * properties expose these values and derive the client area and metafile bounds from them.
 */
using System;
using System.Collections;
using System.Drawing;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.ImageRendering
{
	internal sealed class ContextSettings
	{
		private float					pageWidth;
		private float					pageHeight;
		private float					marginTop;
		private float					marginBottom;
		private float					marginLeft;
		private float					marginRight;
		private int						columnCount;
		private float					columnSpacing;
		
		/// <summary>
		/// Defaults used until DeviceInfo is assigned: 96 DPI and TIFF, unless the constructor
		/// picks PDF.
		/// </summary>
		private int						dpiX				= 96;
		private int						dpiY				= 96;
		private FormatEncoding			outputFormat		= FormatEncoding.TIFF;
		/// <summary>
		/// Kept apart from outputFormat so SetDeviceInfo can fall back to the renderer's own
		/// format.
		/// </summary>
		private FormatEncoding			defaultOutputFormat	= FormatEncoding.TIFF;
		private RectangleF				metafileBounds		= RectangleF.Empty;
		private int						startPage			= 0;
		private int						endPage				= 0;

		internal ContextSettings(RendererFormat rendererFormat)
		{
			if ( RendererFormat.PDF == rendererFormat )
				this.outputFormat = this.defaultOutputFormat = FormatEncoding.PDF;
		}

		internal void	InitReportPage(Telerik.Reporting.Report report, int columnCount, float columnSpacing)
		{
			PageSettings pageSettings = report.PageSettings;
			SizeU pageSize = pageSettings.PaperSize;

			// Landscape swaps the paper sides: a paper size of 816 × 1056 pixels gives pageWidth
			// 1056 and pageHeight 816.
			this.pageWidth = pageSettings.Landscape ? pageSize.Height.FPixels : pageSize.Width.FPixels;
			this.pageHeight = pageSettings.Landscape ? pageSize.Width.FPixels : pageSize.Height.FPixels;
			
			MarginsU margins = pageSettings.Margins;
			this.marginTop		= margins.Top.FPixels;
			this.marginBottom	= margins.Bottom.FPixels;
			this.marginLeft		= margins.Left.FPixels;
			this.marginRight	= margins.Right.FPixels;

			// Zero or negative counts become 1, so checks against ColumnCount - 1 still see a last
			// column at index 0.
			this.columnCount	= Math.Max(1, columnCount);
			this.columnSpacing	= columnSpacing;
			
		}

		#region Public Properties
        
        internal Hashtable DeviceInfo
        {
            set { this.SetDeviceInfo(value); }
        }

		internal float  PageWidth 
		{
			get { return this.pageWidth; }
		}

		internal float  PageHeight 
		{
			get { return this.pageHeight; }
		}

		internal float	ClientWidth
		{
            // With width 816 and left and right margins of 96 each, the client width is 624.
            get { return pageWidth - marginLeft - marginRight; }
		}

		internal float	ClientHeight
		{
			get { return this.pageHeight - this.marginTop - this.marginBottom; }
		}

		internal float	MarginTop 
		{
			get { return this.marginTop; }
		}

		internal float	MarginBottom 
		{
			get { return this.marginBottom; }
		}

		internal float	MarginLeft 
		{
			get { return this.marginLeft; }
		}

		internal float	MarginRight 
		{
			get { return this.marginRight; }
		}

		internal int	ColumnCount 
		{
			get { return this.columnCount; }
		}

		internal float	ColumnSpacing 
		{
			get { return this.columnSpacing; }
		}

		internal int	DpiX 
		{
			get { return this.dpiX; }
		}

		internal int	DpiY 
		{
			get { return this.dpiY; }
		}

		internal FormatEncoding	OutputFormat 
		{
			get { return this.outputFormat; }
		}

		internal RectangleF		MetafileBounds 
		{
			get
			{
                // RectangleF.IsEmpty is true while width or height is zero or less, so the default
                // page rectangle is rebuilt on each read until the page size is positive, and is
                // then cached.
                if (this.metafileBounds.IsEmpty)
                {
                    this.metafileBounds = new RectangleF(0, 0, this.PageWidth, this.PageHeight);
                }

				return this.metafileBounds; 
			}
		}

		internal int	StartPage 
		{
			get { return this.startPage; }
			set { this.startPage = value; }
		}
	
		internal int	EndPage 
		{
			get { return this.endPage; }
			set { this.endPage = value; }
		}

		#endregion

		#region Private Methods

		private void SetDeviceInfo(Hashtable deviceInfo)
		{
			// Each setting falls back to its default when the key is missing or unreadable; a null
			// table resets everything to the defaults. The output format defaults to the one the
			// constructor chose for the renderer.
			this.outputFormat	= (FormatEncoding) this.GetEnum(deviceInfo, "OutputFormat", typeof(FormatEncoding), this.defaultOutputFormat);
			// GetInt accepts an int or a string that parses as one, so "300" and 300 both give
			// 300.
			this.dpiX			= this.GetInt(deviceInfo, "DpiX", 96);
			this.dpiY			= this.GetInt(deviceInfo, "DpiY", 96);
			this.startPage		= this.GetInt(deviceInfo, "StartPage", 0);
			this.endPage		= this.GetInt(deviceInfo, "EndPage", 0);
		}

		/// <summary>
		/// Missing keys, a null table, unparsable strings and values of any other type, such as a
		/// long, all yield defaultValue.
		/// </summary>
		private int GetInt(Hashtable deviceInfo, string key, int defaultValue)
		{
            if (null != deviceInfo)
            {
                object val = deviceInfo[key];
                if (val is int)
                {
                    return (int)val;
                }
                if (val is string)
                {
                    int intVal;
                    if (Int32.TryParse(val as string, out intVal))
                        return intVal;
                }
            }

			return defaultValue;
        }

		/// <summary>
		/// Matches enum names case-insensitively, so "png" finds PNG. Enum.Parse also accepts
		/// numeric strings, even ones with no named member. A non-string value, a missing key
		/// (null) or an unknown name throws, and the catch returns defaultValue.
		/// </summary>
		private object GetEnum(Hashtable deviceInfo, string key, Type enumType, object defaultValue)
		{
			object returnValue = defaultValue;

			try
			{
                if (null != deviceInfo)
                {
                    string stringVal = (string)deviceInfo[key];
                    returnValue = Enum.Parse(enumType, stringVal, true);
                }
			}
			catch 
			{
				return defaultValue;
			}

			return returnValue;
        }

        #endregion
    }


}
