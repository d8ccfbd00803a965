/*
 * Container for a report section. It starts at 0,0 with the section's Width and Height in FPixels,
 * so the source must be a ReportSectionBase or the size lines throw. In CalculateItemMeasurement a
 * hidden section goes through AdjustHiddenItem. A visible one grows to fit its children and, when
 * ShouldKeepTogether is true, which is the default here, asks KeepTogether for a move distance; a
 * non-zero distance restores the saved state and returns an adjustment so the container's loop
 * runs again.
 */
namespace Telerik.Reporting.ImageRendering
{
    internal class RenderingSection : RenderingItemContainer
    {
        protected virtual bool ShouldKeepTogether
        {
            get { return true; }
        }

        internal RenderingSection(ReportItemBase source, RenderingItem parent, CompositionBase composition)
            : base(source, parent, composition)
        {
            ReportSectionBase section = source as ReportSectionBase;

            Measurements.Left = 0f;
            Measurements.Top = 0f;
            Measurements.Width = section.Width.FPixels;
            Measurements.Height = section.Height.FPixels;
        }

        protected override Adjustments CalculateItemMeasurement(CompositionBase.Orientation orientation,
            float childrenMaximumDistance, ItemState savedState, Adjustments adjustments)
        {
            if (!source.Visible)
            {
                AdjustHiddenItem(orientation);
                return null;
            }

            base.CalculateItemMeasurement(orientation, childrenMaximumDistance, savedState, adjustments);

            if (ShouldKeepTogether)
            {
                float distance = KeepTogether(orientation);
                if (0f != distance)
                {
                    return RestoreAndAdjust(savedState,
                                             new Adjustments(
                                                 new Adjustment(this, distance)),
                                             orientation);
                }
            }
            return null;
        }
    }
}
