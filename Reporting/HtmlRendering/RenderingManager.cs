/*
 * Maps item types to renderers. A lookup tries the exact type, then the nearest registered base
 * type, then the NeedRenderer event, and stores any hit under the exact type so later lookups for
 * it are direct.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Collections.Generic;

namespace Telerik.Reporting.HtmlRendering
{
	/// <summary>
	/// Manages renderers registered for report item types
	/// </summary>
	public class RenderingManager
	{
		#region Constructors

		public RenderingManager()
		{
		}

		#endregion

		#region Event Prototypes

		public event RenderingExtensionEventHandler NeedRenderer;

		#endregion

		#region Public methods

		/// <summary>
		/// Overwrites any earlier entry for the type.
		/// </summary>
		public void RegisterRenderer(Type type, IReportItemRender itemRender)
		{
            this.extensionMap[type] = itemRender;
		}

		/// <summary>
		/// Keeps the key with a null value rather than removing it.
		/// </summary>
		public void UnregisterRenderer(Type type)
		{
            this.extensionMap[type] = null;
		}

		#endregion

		#region Protected

		protected IReportItemRender GetRegisteredRenderer(Type type)
		{
			IReportItemRender renderingExtension = FindExtension(type);
			if (null == renderingExtension)
			{
				renderingExtension = OnNeedRenderer(type);
				if (null != renderingExtension)
				{
                    this.extensionMap[type] = renderingExtension;
				}
			}

			return renderingExtension;
		}

		/// <summary>
		/// Returns the renderer that subscribers set in the event args, or null when nobody
		/// subscribes.
		/// </summary>
		protected virtual IReportItemRender OnNeedRenderer(Type type)
		{
			if (null != NeedRenderer)
			{
				RenderingExtensionEventArgs renderingExtensionEventArgs = new RenderingExtensionEventArgs(type);
				NeedRenderer(this, renderingExtensionEventArgs);
				return renderingExtensionEventArgs.RenderingExtension;
			}
			return null;
		}

		#endregion

		#region Private methods

		// Finds the renderer registered for the type itself or for its closest ancestor.
		private IReportItemRender FindExtension(Type type)
		{
			object renderingExtension = this.extensionMap[type];

			if (renderingExtension is IReportItemRender)
			{
				return (IReportItemRender) renderingExtension;
			}

			// Find the type with closest ancestor
			ArrayList types = new ArrayList();
            // Collects every registered key the type can be assigned to, including its base
            // classes and interfaces.
            foreach (Type key in this.extensionMap.Keys)
			{
				if (key.IsAssignableFrom(type))
				{
					types.Add(key);
				}
			}
			// No extender found
			if (types.Count == 0)
			{
				return null;
			}
			// Sort the extenders by ancestor distance
			types.Sort(new TypeComparer());
            // Use the closest extender
            renderingExtension = this.extensionMap[(Type)types[0]];

			// Example: with only ReportSection registered, a lookup for DetailSection picks
			// ReportSection's renderer and stores it under DetailSection.
			if (renderingExtension is IReportItemRender)
			{
                this.extensionMap[type] = renderingExtension;
				return (IReportItemRender) renderingExtension;
			}
			return null;
		}

		class TypeComparer : IComparer
		{
			#region IComparer Members

			/// <summary>
			/// Returns 1 when x is a base of y, so sorting puts more derived types first;
			/// Compare(ReportSection, DetailSection) gives 1.
			/// </summary>
			public int Compare(object x, object y)
			{
				Type typeX = (Type) x;
				Type typeY = (Type) y;
				return
					typeX == typeY? 0 :
					typeX.IsAssignableFrom(typeY) ? 1 :
					-1;
			}

			#endregion
		}

		#endregion

		/// <summary>
		/// A HybridDictionary switches from a list to a hashtable as it grows, and a missing key
		/// reads as null.
		/// </summary>
		private HybridDictionary extensionMap = new HybridDictionary();
	}
}
