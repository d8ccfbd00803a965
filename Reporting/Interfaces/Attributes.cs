/*
 * Class-level attributes that a rendering extension carries: its name, a plain description, the
 * name of a resource holding a localized description, and whether it is visible. Each keeps the
 * one value its constructor takes and exposes it through a read-only property. AttributeUsage
 * limits them to classes, and since none allows multiple use, a class carries each one at most
 * once.
 */
using System;

namespace Telerik.Reporting.Interfaces.Attributes
{
    /// <summary>
    /// The name a rendering extension is chosen by.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ExtensionNameAttribute : Attribute
    {
        private string name;

        public ExtensionNameAttribute(string name)
        {
            this.name = name;
        }

        public string Name
        {
            get { return this.name; }
        }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ExtensionDescriptionAttribute : Attribute
    {
        private string description;

        public ExtensionDescriptionAttribute(string description)
        {
            this.description = description;
        }

        public string Description
        {
            get { return this.description; }
        }
    }

    /// <summary>
    /// Names the resource that holds the description.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ExtensionLocalizedDescriptionAttribute : Attribute
    {
        private string description;

        /// <summary>
        /// The value is a resource name, not text to show, and is stored unchanged.
        /// </summary>
        public ExtensionLocalizedDescriptionAttribute(string description)
        {
            this.description = description;
        }

        public string Description
        {
            get { return this.description; }
        }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ExtensionVisibleAttribute : Attribute
    {
        private bool visible;

        /// <summary>
        /// A single flag, stored unchanged and exposed read-only through Visible.
        /// </summary>
        public ExtensionVisibleAttribute(bool visible)
        {
            this.visible = visible;
        }

        public bool Visible
        {
            get { return this.visible; }
        }
    }
}
