using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting
{
    /// <summary>
    /// Base of the report, its sections and their items.
    /// </summary>
    public class ReportItemBase : Component
    {
        /// <summary>
        /// The child items in the order they were added.
        /// </summary>
        public class ItemCollection : Collection<ReportItemBase>
        {
            public void AddRange(ReportItemBase[] items)
            {
                foreach (ReportItemBase item in items)
                {
                    this.Add(item);
                }
            }

            /// <summary>
            /// The first item of the given type or of a type derived from it, or null.
            /// </summary>
            public ReportItemBase FindItem(Type type)
            {
                foreach (ReportItemBase item in this)
                {
                    if (type.IsInstanceOfType(item))
                    {
                        return item;
                    }
                }
                return null;
            }
        }

        private string name = string.Empty;
        private Style style = new Style();
        private bool visible = true;
        private ItemCollection items = new ItemCollection();

        public event EventHandler PreRender;

        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        public Style Style
        {
            get { return this.style; }
        }

        public bool Visible
        {
            get { return this.visible; }
            set { this.visible = value; }
        }

        public ItemCollection Items
        {
            get { return this.items; }
        }

        /// <summary>
        /// A copy with its own style; a deep copy also gets its own copies of the child items.
        /// Event handlers stay attached to the copy.
        /// </summary>
        public ReportItemBase DeepClone(bool deep)
        {
            ReportItemBase clone = (ReportItemBase)this.MemberwiseClone();
            clone.style = this.style.Clone();
            clone.items = new ItemCollection();
            foreach (ReportItemBase item in this.items)
            {
                clone.items.Add(deep ? item.DeepClone(true) : item);
            }
            return clone;
        }

        internal void RaisePreRender(EventArgs e)
        {
            EventHandler handler = this.PreRender;
            if (null != handler)
            {
                handler(this, e);
            }
        }
    }
}
