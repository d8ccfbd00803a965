/*
 * Snapshot of a container's own state plus one child snapshot per item, so a layout attempt can be
 * rolled back. Save stores the base state, then each child's SaveState result in order. Restore
 * replays the snapshots by index onto the container's current items, so the item list must not
 * shrink between the two calls.
 */
using System;
using System.Collections.Generic;

namespace Telerik.Reporting.ImageRendering
{
    internal class ContainerItemState : ItemState
    {
        private List<ItemState> itemStateList = null;

        internal override void Save(RenderingItem item)
        {
            base.Save(item);

            // The item must be a RenderingItemContainer. The cast throws InvalidCastException
            // otherwise.
            RenderingItemContainer itemContainer = (RenderingItemContainer)item;
            RenderingItemCollection items = itemContainer.Items;
            if (null != items && items.Count > 0)
            {
                // A null or empty item list leaves itemStateList null, and Restore then restores
                // only the base state.
                itemStateList = new List<ItemState>(items.Count);
                for (int i = 0; i < items.Count; i++)
                {
                    itemStateList.Add(items[i].SaveState());
                }
            }
        }

        internal override void Restore(RenderingItem item)
        {
            base.Restore(item);
            RenderingItemContainer itemContainer = (RenderingItemContainer)item;
            if (null != itemStateList)
            {
                RenderingItemCollection items = itemContainer.Items;
                for (int i = 0; i < itemStateList.Count; i++)
                {
                    itemStateList[i].Restore(items[i]);
                }
            }
        }
    }
}
