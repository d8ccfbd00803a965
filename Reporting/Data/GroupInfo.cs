/*
 * Collects the field, group-by and sort lists that DataSetHelper.SelectGroupByInto needs, built
 * only by FromGroup from a group's grouping, data field and sorting expressions.
 */
using System.Collections;
using System.Collections.Generic;

namespace Telerik.Reporting.Data
{
    internal class GroupInfo
    {
        public static GroupInfo FromGroup(IGroup group)
        {
            GroupInfo groupInfo = new GroupInfo();

            // Each grouping expression is parsed like a data field, so it may carry an aggregate
            // or alias; its sort order stays empty.
            foreach (GroupExpression groupExpression in group.Grouping)
            {
                groupInfo.groupByList.Add(FieldInfo.Parse(groupExpression.FieldName));
            }

            foreach (FilterExpression filterEx in group.Filters)
            {
            }

            // A null data field collection leaves the field list empty; SelectGroupByInto then
            // fills it with the group-by fields.
            ICollection<string> dataFields = group.GetDataFields();
            if (null != dataFields)
            {
                foreach (string dataField in dataFields)
                {
                    groupInfo.fieldList.Add(FieldInfo.Parse(dataField));
                }
            }

            foreach (SortExpression sortEx in group.Sorting)
            {
                FieldInfo fieldInfo = FieldInfo.Parse(sortEx.FieldName);
                // Any sort order other than Desc is stored as Asc.
                fieldInfo.SortOrder = (SortOrder.Desc == sortEx.SortOrder) ? "Desc" : "Asc";
                groupInfo.sortList.Add(fieldInfo);
            }
            return groupInfo;
        }

        //fields for SELECT GROUP BY
        private FieldInfoCollection fieldList = new FieldInfoCollection();
        // fields for GROUP BY
        private FieldInfoCollection groupByList = new FieldInfoCollection();
        //SORTING
        private FieldInfoCollection sortList = new FieldInfoCollection();

        private GroupInfo()
        {
        }

        /// <summary>
        /// Returns the live collection, which SelectGroupByInto extends in place with the group-by
        /// fields.
        /// </summary>
        public FieldInfoCollection FieldList
        {
            get
            {
                return fieldList;
            }
        }

        public FieldInfoCollection GroupByList
        {
            get
            {
                return groupByList;
            }
        }

        public FieldInfoCollection SortList
        {
            get
            {
                return sortList;
            }
        }
    }
}
