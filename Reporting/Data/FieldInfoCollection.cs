/*
 * Typed list of FieldInfo entries with value-based lookup, used for the field, group-by and sort
 * lists.
 */
namespace Telerik.Reporting.Data
{
    using System.Collections;

    internal class FieldInfoCollection : CollectionBase
    {
        public FieldInfoCollection()
        {
        }

        /// <summary>
        /// The new entry has an empty sort order, unlike the FieldInfo(string) constructor, which
        /// sets Asc.
        /// </summary>
        public int Add(string fieldName)
        {
            FieldInfo fieldInfo = new FieldInfo();
            fieldInfo.FieldName = fieldName;
            return Add(fieldInfo);
        }

        public int Add(FieldInfo fieldInfo)
        {
            return List.Add(fieldInfo);
        }

        public void Insert(int index, FieldInfo fieldInfo)
        {
            List.Insert(index, fieldInfo);
        }

        public bool Contains(FieldInfo field)
        {
            return (0 <= IndexOf(field));
        }

        /// <summary>
        /// Linear search matching name, aggregate, sort order and alias together, returning -1 when
        /// none matches; aliases compare through the getter, so an unset alias equals one set to
        /// the field name.
        /// </summary>
        public int IndexOf(FieldInfo field)
        {
            for (int i = 0; i < this.Count; i++)
            {
                if (this[i].FieldName == field.FieldName
                    && this[i].Aggregate == field.Aggregate
                    && this[i].SortOrder == field.SortOrder
                    && this[i].FieldAlias == field.FieldAlias)
                {
                    return i;
                }
            }
            return -1;
        }

        public FieldInfo this[int index]
        {
            get
            {
                return (FieldInfo)List[index];
            }
            set
            {
                List[index] = value;
            }
        }
    }
}
