/*
 * Models one report group for paging decisions. Each node holds an optional header and footer and
 * either detail sections or nested groups, and their heights decide whether the group must start
 * on a new page. Height sums the details, or the child groups when there are no details, plus the
 * header and footer. NeedsNewPage picks how much height must fit from the header's keep-together
 * setting and compares it with the space left.
 */
using System.Collections.Generic;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.HtmlRendering
{
    internal class ItemGroup
    {
        private GroupHeaderSection headerSection;
        private GroupFooterSection footerSection;
        public bool HasAtLeastOneItemRendered;
        public bool GroupIsRendered;
        private Unit groupHeight = Unit.Empty;
        private List<ItemGroup> groups = new List<ItemGroup>();
        private List<DetailSection> details = new List<DetailSection>();

        public List<ItemGroup> Groups
        {
            get
            {
                return this.groups;
            }
        }

        public List<DetailSection> Details
        {
            get
            {
                return this.details;
            }
        }

        public void Add( DetailSection section )
        {
            this.details.Add( section );
        }

        public void Add( ItemGroup group )
        {
            this.groups.Add( group );
        }

        public GroupHeaderSection HeaderSection
        {
            get
            {
                return this.headerSection;
            }
            set
            {
                this.headerSection = value;
            }
        }

        public GroupFooterSection FooterSection
        {
            get
            {
                return this.footerSection;
            }
            set
            {
                this.footerSection = value;
            }
        }

        /// <summary>
        /// Without a header the group has no keep-together rule and reports None.
        /// </summary>
        public GroupKeepTogether GroupKeepTogether
        {
            get
            {
                if( headerSection != null )
                {
                    return headerSection.GroupKeepTogether;
                }
                return GroupKeepTogether.None;
            }
        }

        public bool HasDetails
        {
            get
            {
                return details.Count > 0;
            }
        }

        /// <summary>
        /// Details win over child groups, so only one of the two lists is summed. Example: details
        /// of 20 and 30 px with a 10 px header and a 5 px footer give 65 px.
        /// </summary>
        public Unit Height
        {
            get
            {
                Unit height = Unit.Empty;
                if( this.details.Count > 0 )
                {
                    foreach( DetailSection section in this.details )
                    {
                        height += section.Height;
                    }
                }
                else if( this.groups.Count > 0 )
                {
                    foreach( ItemGroup group in this.groups )
                    {
                        height += group.Height;
                    }
                }
                if( null != this.headerSection )
                {
                    height += this.headerSection.Height;
                }
                if( null != this.footerSection )
                {
                    height += this.FooterSection.Height;
                }
                return height;
            }
        }

        /// <summary>
        /// A group without a header never forces a new page. WholeGroup needs the full height,
        /// FirstDetail the header plus the first detail, and None only the header. The page breaks
        /// only when that height exceeds the remaining pixels, so a 40 px header fits in exactly 40
        /// px.
        /// </summary>
        public bool NeedsNewPage( int remainingPageHeight )
        {
            if( null == this.headerSection )
            {
                return false;
            }
            Unit neededHeight = Unit.Empty;
            switch( this.HeaderSection.GroupKeepTogether )
            {
                case GroupKeepTogether.WholeGroup:
                    neededHeight = this.Height;
                    break;
                case GroupKeepTogether.FirstDetail:
                    neededHeight = this.GetKeepFirstDetailGroupHeight();
                    break;
                case GroupKeepTogether.None:
                    neededHeight = this.headerSection.Height;
                    break;
            }
            return neededHeight.Pixels > remainingPageHeight;
        }

        /// <summary>
        /// Follows the first child group down until a level with details, then checks whether its
        /// first detail breaks before; it assumes each level visited has at least one group or
        /// detail.
        /// </summary>
        protected bool HasPageBreak
        {
            get
            {
                if( this.groups.Count > 0 )
                {
                    return this.groups[0].HasPageBreak;
                }
                else
                {
                    return this.details[0].PageBreak == PageBreak.Before;
                }
            }
        }

        /// <summary>
        /// Adds to the header height either the first detail or the first child group measured by
        /// its own rule: the whole height for WholeGroup, otherwise that group's header plus its
        /// first detail, recursively. Example: a 10 px header and a 60 px WholeGroup child give 70
        /// px.
        /// </summary>
        public Unit GetKeepFirstDetailGroupHeight()
        {
            Unit neededHeight = this.HeaderSection.Height;
            if( this.details.Count > 0 )
            {
                neededHeight += this.details[0].Height;
            }
            else if( this.groups.Count > 0 )
            {
                ItemGroup group = this.groups[0];
                switch( group.GroupKeepTogether )
                {
                    case GroupKeepTogether.WholeGroup:
                        neededHeight += group.Height;
                        break;
                    case GroupKeepTogether.None:
                    case GroupKeepTogether.FirstDetail:
                        neededHeight += group.GetKeepFirstDetailGroupHeight();
                        break;
                }
            }
            return neededHeight;
        }
    }
}
