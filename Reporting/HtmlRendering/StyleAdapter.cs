namespace Telerik.Reporting.HtmlRendering
{
    using System;
    using Telerik.Reporting.Drawing;

    /// <summary>
	/// This class creates CSS classes and styles based on the needed style, height and width  
	/// </summary>
	internal class StyleAdapter
	{
		/// <summary>
		/// Converts a style to CSS class 
		/// </summary>
		/// <param name="style">The style to convert</param>
		/// <param name="styleManager">StyleManager instance</param>
		/// <returns>Returns a CSS class</returns>
		static public string GetCssClass(Style style, StyleManager styleManager)
		{
			return styleManager.GetClassName(StyleAdapter.GetCssStyle(style));
		}

		/// <summary>
		/// Converts a style to CSS style 
		/// </summary>
		/// <param name="style">The style to convert</param>
		/// <returns>Returns a CSS style</returns>
		static public string GetCssStyle(Style style)
		{
			return StyleAdapter.GetCssStyle(style, -1, -1);
		}

		/// <summary>
		/// Converts width and height to CSS class 
		/// </summary>		
		/// <param name="width">Width in pixels</param>
		/// <param name="height">Height in pixels</param>
		/// <param name="styleManager">StyleManager instance</param>
		/// <returns>Returns a CSS class</returns>
		static public string GetCssClass(int width, int height, StyleManager styleManager)
		{
			return styleManager.GetClassName(StyleAdapter.GetCssStyle(width, height));
		}

		/// <summary>
		/// Converts width and height to CSS style 
		/// </summary>		
		/// <param name="width">Width in pixels</param>
		/// <param name="height">Height in pixels</param>
		/// <returns>Returns a CSS style</returns>
		static public string GetCssStyle(int width, int height)
		{
			return StyleAdapter.GetCssStyle(null, width, height);
		}

		/// <summary>
		/// Converts a style combined with width and height to CSS class 
		/// </summary>
		/// <param name="style">The style to convert</param>
		/// <param name="width">Width in pixels</param>
		/// <param name="height">Height in pixels</param>
		/// <param name="styleManager">StyleManager instance</param>
		/// <returns>Returns a CSS class</returns>
		static public string GetCssClass(Style style, int width, int height, StyleManager styleManager)
		{
			return styleManager.GetClassName(StyleAdapter.GetCssStyle(style, width, height));
		}

		/// <summary>
		/// Converts a style combined with width and height to CSS style 
		/// </summary>
		/// <param name="style">The style to convert</param>
		/// <param name="width">Width in pixels</param>
		/// <param name="height">Height in pixels</param>
		/// <returns>Returns a CSS style</returns>
		static public string GetCssStyle(Style style, int width, int height)
		{
			// Both defaults are 0, which matches no enum member, so no overflow or word-wrap entry
			// is added.
			return StyleAdapter.GetCssStyle(style, width, height, default(Overflow), default(WordWrap));
		}

		/// <summary>
		/// Converts a style combined with width,  height, overflow and wordWrap to CSS class 
		/// </summary>
		/// <param name="style">The style to convert</param>
		/// <param name="width">Width in pixels</param>
		/// <param name="height">Height in pixels</param>
		/// <param name="overflow">Overflow</param>
		/// <param name="wordWrap">WordWrap</param>
		/// <param name="styleManager">StyleManager instance</param>
		/// <returns>Returns a CSS class</returns>
		static public string GetCssClass(Style style, int width, int height, Overflow overflow, WordWrap wordWrap, StyleManager styleManager)
		{
			return styleManager.GetClassName(StyleAdapter.GetCssStyle(style, width, height, overflow, wordWrap));
		}

		/// <summary>
		/// Converts a style combined with width,  height, overflow and wordWrap to CSS style 
		/// </summary>
		/// <param name="style">The style to convert</param>
		/// <param name="width">Width in pixels</param>
		/// <param name="height">Height in pixels</param>
		/// <param name="overflow">Overflow</param>
		/// <param name="wordWrap">WordWrap</param>
		/// <returns>Returns a CSS style</returns>
		static public string GetCssStyle(Style style, int width, int height, Overflow overflow, WordWrap wordWrap)
		{
			StyleBuilder stylebuilder;
			if (style != null)
				stylebuilder = StyleBuilder.FromStyle(style);
			else
				stylebuilder = new StyleBuilder();

			//ignore width
			if (width >= 0)
			{
				if (style != null)
				{
					// The style's horizontal padding and border are subtracted so the outer box
					// keeps the given width. Width 100 with 4.5px padding and 1px borders gives
					// ceil(5.5)=6, so 94px, clamped at 0.
					double paddings = style.Padding.Left.FPixels + style.Padding.Right.FPixels;
					double borderWidth = style.BorderWidth.Left.FPixels + style.BorderWidth.Right.FPixels;

					width -= (int) Math.Ceiling(paddings + borderWidth);
					if (width < 0)
						width = 0;
				}

				stylebuilder["width"] = string.Format("{0}px", width);
			}

			if (height >= 0)
			{
				stylebuilder["height"] = string.Format("{0}px", height);
			}
			// Only values from 1 up are written, so the default 0 leaves overflow unset.
			if (overflow > 0)
			{
				stylebuilder["overflow"] = Enum.GetName(typeof(Overflow), overflow);
			}

			switch (wordWrap)
			{
				case WordWrap.normal:
					stylebuilder["word-wrap"] = "normal";
					break;
				case WordWrap.breakWord:
					stylebuilder["word-wrap"] = "break-word";
					break;
			}

			// The same style text always maps to the same class, so property order here decides
			// class reuse.
			return stylebuilder.ToString();
		}
	}
}
