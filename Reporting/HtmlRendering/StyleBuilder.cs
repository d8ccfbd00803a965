using System.Text;
using System.Collections.Specialized;
using System.Reflection;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;

namespace Telerik.Reporting.HtmlRendering
{
	using Telerik.Reporting.Drawing;

	/// <summary>
	/// This class creates a string dictionary containing CSS properties and creates a CSS styles based on that dictionary 
	/// </summary>
	internal class StyleBuilder : System.Collections.Specialized.ListDictionary
	{
		/// <summary>
		/// Creates a CSS style dictionary from Reporting.Drawing.Style
		/// </summary>
		/// <param name="style">Reporting.Drawing.Style</param>
		/// <returns>Returns CSS style dictionary</returns>
		static public StyleBuilder FromStyle(Style style)
		{			
			StyleBuilder result = new StyleBuilder();
			result.Init(style);
			return result;
		}

		/// <summary>
		/// Renders CSS style dictionary using HTML 4.0 specific styles
		/// </summary>
		/// <param name="writer">HTML writer</param>
		public void Render(HtmlTextWriter writer) 
		{		
			foreach(string s in this.Keys) 
			{				
				// Keys are written in insertion order.
				writer.AddStyleAttribute(s, (string)this[s]);
			}
		}		

		/// <summary>
		/// Creates a CSS style using the CSS style dictionary
		/// </summary>
		/// <returns>Returns a CSS style</returns>
		public override string ToString()
		{			
			StringBuilder result = new StringBuilder();
			foreach(string s in this.Keys) 
			{
				result.Append(s + ":" + this[s] + ";");
			}			
			// The whole string is lower-cased, values included, so font names and colour text also
			// end up lower-case.
			return result.ToString().ToLower();
		}

		/// <summary>
		/// Initializes the CSS style dictionary using Reporting.Drawing.Style
		/// </summary>
		/// <param name="style">The style to convert</param>
		private void Init(Style style)
		{			
			// Order matters: a later key such as a per-side border overrides the general "border-"
			// entry in the CSS.
			PropertyDescriptorCollection styleProperties = TypeDescriptor.GetProperties(style);

			AddCSSProperty(styleProperties["BackgroundColor"], "background-color",  style);
			AddCSSProperty(styleProperties["Color"], "color", style);
			AddCSSProperty(styleProperties["VerticalAlign"], "vertical-align", style, style.VerticalAlign.ToString().ToLower());
			AddCSSProperty(styleProperties["TextAlign"], "text-align", style, style.TextAlign.ToString().ToLower());			
			
			BuildPaddingStyleString(style.Padding);
			BuildBorderStyleString(style.BorderStyle, "style");
			BuildBorderStyleString(style.BorderColor, "color");
			BuildBorderStyleString(style.BorderWidth, "width");
			BuildFontStyleString(style.Font);
		}

		/// <summary>
		/// Converts the value to HTML format string.
		/// </summary>
		/// <param name="value">Converts the value to HTML format string</param>
		/// <returns>Returns the converted value</returns>
		static private string ConvertToHtml(object value)
		{
            if (value is Color)
            {
                return ColorTranslator.ToHtml((Color)value);
            }

            // Values with no string converter become an empty entry rather than being skipped.
            TypeConverter converter = TypeDescriptor.GetConverter(value);
			if (converter.CanConvertTo(typeof(string)))
			{
				return converter.ConvertToString(value);
			}

			return string.Empty;
		}

		/// <summary>
		/// Adds a value of a property to the CSS dictionary
		/// </summary>
		/// <param name="property">Property descriptor of a point measure to an HTML value</param>
		/// <param name="cssPropertyName">CSS property </param>		
		/// <param name="value">The value of a point measure as string</param>
		private void AddCSSProperty(PropertyDescriptor property, string cssPropertyName, object component, object value)
		{			
			// The descriptor and component are unused here; the last value set for a key wins.
			this[cssPropertyName] = value;
		}

		/// <summary>
		/// Adds a value of a property to the CSS dictionary
		/// </summary>
		/// <param name="property">Property descriptor of a point measure to an HTML value</param>
		/// <param name="cssPropertyName">CSS property </param>
		private void AddCSSProperty(PropertyDescriptor property, string cssPropertyName, object component)
		{			
			AddCSSProperty(property, cssPropertyName, component, ConvertToHtml(property.GetValue(component)));
		}

		/// <summary>
		/// Builds a string with CSS border properties, sets and adds to the dictionary values for a specific border properties
		/// </summary>
		/// <param name="borderBase">Object containing border properties</param>
		/// <param name="cssPropertyName">CSS border property</param>
		private void BuildBorderStyleString(BorderBase borderBase, string cssPropertyName)
		{
			PropertyDescriptorCollection borderDescriptorCollection = TypeDescriptor.GetProperties(borderBase);
			
			AddCSSProperty(borderDescriptorCollection["Default"], ("border-" + cssPropertyName), borderBase);	
			AddCSSProperty(borderDescriptorCollection["Left"], ("border-left-" + cssPropertyName), borderBase);
			AddCSSProperty(borderDescriptorCollection["Top"], ("border-top-" + cssPropertyName), borderBase);
			AddCSSProperty(borderDescriptorCollection["Right"], ("border-right-" + cssPropertyName), borderBase);
			AddCSSProperty(borderDescriptorCollection["Bottom"], ("border-bottom-" + cssPropertyName), borderBase);
		}

		/// <summary>
		/// Builds a string with CSS font properties, sets and adds to the dictionary values for a specific  font properties
		/// </summary>
		/// <param name="font">Object containing font properties</param>
		private void BuildFontStyleString(Font font)
		{
			PropertyDescriptorCollection fontDescriptorCollection = TypeDescriptor.GetProperties(font);

			AddCSSProperty(fontDescriptorCollection["Name"], "font-family", font);
			AddCSSProperty(fontDescriptorCollection["Size"], "font-size", font);			
			AddCSSProperty(fontDescriptorCollection["Bold"], "font-weight", font, (font.Bold ? "bold" : "normal"));
			AddCSSProperty(fontDescriptorCollection["Italic"], "font-style", font, (font.Italic ? "italic" : "normal"));

            // Both underline and strikeout can be combined; with neither, no text-decoration entry
            // is added.
            string textDecorationProperties = string.Empty;
            textDecorationProperties += font.Underline ? "underline " : "";
            textDecorationProperties += font.Strikeout ? "line-through " : "";
            if (textDecorationProperties.Length > 0)
            {
                this["text-decoration"] = textDecorationProperties;
            }
        }

		/// <summary>
		/// Builds a string with CSS padding properties, sets and adds to the dictionary values for specific padding properties
		/// </summary>
		/// <param name="padding">Object containing padding properties</param>
		private void BuildPaddingStyleString(Padding padding)
		{
			PropertyDescriptorCollection paddingDescriptorCollection = TypeDescriptor.GetProperties(padding);
		
			AddCSSProperty(paddingDescriptorCollection["Left"], "padding-left",  padding);			
			AddCSSProperty(paddingDescriptorCollection["Right"], "padding-right",  padding);			
			AddCSSProperty(paddingDescriptorCollection["Top"], "padding-top", padding);			
			AddCSSProperty(paddingDescriptorCollection["Bottom"], "padding-bottom", padding);
		}
	}
}
