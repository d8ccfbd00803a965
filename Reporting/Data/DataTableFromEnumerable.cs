/*
 * Turns an arbitrary enumerable into a MainTable on the first call to GetDataTable.
 * ParseProperties builds the schema from the list's ITypedList properties, from a first data row's
 * table, from the element type's properties, or as a single Item column for a bindable element
 * type; finding that type may consume the first item. FillData then adds an OriginalDataItem
 * column and one row per item. It reads the items through AdvancedEnumerable, which replays that
 * consumed first item and continues the same enumerator instead of restarting the source. Columns
 * come only from types that Utils.IsBindableType accepts.
 */
using System;
using System.Data;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using Telerik.Reporting.Utilities;

namespace Telerik.Reporting.Data
{
    internal sealed class DataTableFromEnumerable
    {
        private IEnumerable rawEnumerable;
        /// <summary>
        /// Set by ParseProperties when it reads ahead for the first item; the Enumerable property
        /// continues from it instead of starting a new pass.
        /// </summary>
        private IEnumerator rawEnumerator;
        /// <summary>
        /// The item read during schema probing; null when nothing was read or when the first item
        /// itself is null.
        /// </summary>
        private object firstDataItem;
        private bool fillData;

        /// <summary>
        /// True when a schema was built and at least one item exists; FillData runs only then.
        /// </summary>
        private bool hasData;
        private bool isInitialized;

        sealed class DataColumnEx : DataColumn
        {
            private bool isPrimitive = false;
            /// <summary>
            /// Marks the single Item column built for a bindable element type; FillData stores the
            /// whole item there instead of reading a property.
            /// </summary>
            public bool IsPrimitive
            {
                get
                {
                    return isPrimitive;
                }
                set
                {
                    isPrimitive = value;
                }
            }

            public DataColumnEx()
                : base()
            {
            }

            public DataColumnEx(string columnName)
                : base(columnName)
            {
            }

            public DataColumnEx(string columnName, Type dataType)
                : base(columnName, dataType)
            {
            }

            public DataColumnEx(string columnName, Type dataType, string expr)
                : base(columnName, dataType, expr)
            {
            }
        }

        #region Constructors

        public DataTableFromEnumerable(IEnumerable enumerable, bool caseSensitive)
            : this(enumerable, caseSensitive, true)
        {
        }

        MainTable dataTable = new MainTable("MainTable");

        /// <summary>
        /// With fillData false only the schema is built; the enumerable is not touched until
        /// GetDataTable is called.
        /// </summary>
        public DataTableFromEnumerable(IEnumerable enumerable, bool caseSensitive, bool fillData)
        {
            hasData = false;
            isInitialized = false;
            this.dataTable.CaseSensitive = caseSensitive;
            this.rawEnumerable = enumerable;
            this.fillData = fillData;
        }

        #endregion

        /// <summary>
        /// Builds the schema and rows on the first call only; later calls return the same table,
        /// including any changes made to it since.
        /// </summary>
        public MainTable GetDataTable()
        {
            EnsureInitialized();
            return dataTable;
        }

        /// <summary>
        /// Reads the current columns without initializing, so it is 0 before GetDataTable; after
        /// FillData it also counts OriginalDataItem.
        /// </summary>
        public int ColumnCount
        {
            get
            {
                return dataTable.Columns.Count;
            }
        }

        /// <summary>
        /// Reuses the enumerator left by ParseProperties when there is one, so an item read for the
        /// schema is not lost. When nothing was read, a fresh enumerator is made and firstDataItem
        /// is null, so the wrapper passes the items straight through.
        /// </summary>
        private IEnumerable Enumerable
        {
            get
            {
                if (null == rawEnumerator)
                {
                    this.rawEnumerator = rawEnumerable.GetEnumerator();
                }
                return new AdvancedEnumerable(rawEnumerator, firstDataItem);
            }
        }

        private void EnsureInitialized()
        {
            if (!isInitialized)
            {
                Initialize();
                isInitialized = true;
            }
        }

        private void Initialize()
        {
            ParseProperties();
            if ((fillData) && (hasData))
            {
                FillData();
            }
        }

        private void ParseProperties()
        {
            bool hasAtLeastOneItem = true;

            // An ITypedList source supplies the columns directly, and the item probing below is
            // skipped.
            PropertyDescriptorCollection descriptorCollection = GetItemProperties(rawEnumerable);

            // The field firstDataItem is assigned together with the saved enumerator.
            object firstItem = null;
            //We don't have an ITypedList interface, we check for IEnumerator.Current.GetType()
            if (null == descriptorCollection)
            {
                Type enumEltType = null;
                object current = null;

                Type rawType = this.rawEnumerable.GetType();
                Type[] indexType = new Type[] { typeof(int) };

                BindingFlags itemPropertyInfoFlags = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;

                // Looks for a public indexer taking an int, as on List<T> or DataRowCollection,
                // whose return type gives the element type without reading any item.
                PropertyInfo pInfo = rawType.GetProperty("Item", itemPropertyInfoFlags, null, null, indexType, null);
                if (null != pInfo)
                {
                    enumEltType = pInfo.PropertyType;
                }
                // The first item is read only when no typed indexer is found, or when the indexer
                // gives DataRow rows, whose columns come from the first row's table. An empty List
                // of a class type therefore still gets columns from that class and keeps
                // hasAtLeastOneItem true.
                if ((null == enumEltType) || (enumEltType == typeof(object)) || typeof(DataRow).IsAssignableFrom(enumEltType))
                {
                    // This enumerator is kept as rawEnumerator, so FillData continues after the
                    // item read here instead of reading the source twice.
                    IEnumerator tmpEnumerator = this.rawEnumerable.GetEnumerator();
                    if (tmpEnumerator.MoveNext())
                    {
                        current = tmpEnumerator.Current;
                    }
                    else
                    {
                        // An empty source leaves current null; the schema may still come from the
                        // indexer's type, but hasData ends false, so no rows are filled.
                        hasAtLeastOneItem = false;
                    }

                    if (null != current)
                    {
                        enumEltType = current.GetType();
                    }

                    this.rawEnumerator = tmpEnumerator;
                    this.firstDataItem = current;
                }
                //A ADO.NET DataRow is the special case where we want the "real" properties to act as such
                if (null != current && typeof(DataRow).IsAssignableFrom(enumEltType))
                {
                    DataRow row = current as DataRow;
                    foreach (DataColumn col in row.Table.Columns)
                    {
                        CreateColumn(col);
                    }
                    hasData = true;
                    return;
                }

                // An item with its own type descriptor, such as a DataRowView, reports properties
                // per instance, so they are read from the first item rather than from its type.
                if ((null != current) && (current is ICustomTypeDescriptor))
                {
                    descriptorCollection = TypeDescriptor.GetProperties(current);
                }
                else if (null != enumEltType)
                {
                    // An element type that Utils.IsBindableType accepts becomes one column named
                    // Item holding the whole item; any other type contributes its bindable
                    // properties.
                    if (Utils.IsBindableType(enumEltType))
                    {
                        CreateColumn(enumEltType);
                    }
                    else
                    {
                        descriptorCollection = TypeDescriptor.GetProperties(enumEltType);
                    }
                }

                firstItem = current;
            }

            if (null != descriptorCollection && descriptorCollection.Count > 0)
            {
                foreach (PropertyDescriptor descriptor in descriptorCollection)
                {
                    CreateColumn(descriptor);
                }
            }

            FinishedParsingProperties(firstItem);

            hasData = true;

            // A non-empty source that yields no column throws, because nothing can be bound; an
            // empty source with no columns gives an empty table instead.
            if (ColumnCount == 0 && hasAtLeastOneItem)
            {
                OnNoBindableProperties();
            }
            else
            {
                if (!hasAtLeastOneItem)
                {
                    hasData = false;
                }
            }
        }

        private void CreateColumn(Type dataType)
        {
            // Always named Item, so at most one such column exists per table.
            string columnName = "Item";
            if (ShouldCreateColumn(dataType, columnName))
            {
                DataColumnEx dataColumn = new DataColumnEx(columnName);
                dataColumn.ColumnName = columnName;
                dataColumn.DataType = Utils.GetUnderlyingType(dataType);
                dataColumn.IsPrimitive = true;
                this.dataTable.Columns.Add(dataColumn);
            }
        }

        /// <summary>
        /// Copies the name, type, ReadOnly and Expression of the source row's column, so FillData
        /// can read values under the same column name.
        /// </summary>
        private void CreateColumn(DataColumn fromColumn)
        {
            Type dataType = fromColumn.DataType;
            string columnName = fromColumn.ColumnName;
            if (ShouldCreateColumn(dataType, columnName))
            {
                DataColumnEx dataColumn = new DataColumnEx();
                dataColumn.ColumnName = columnName;
                dataColumn.DataType = dataType;
                dataColumn.ReadOnly = fromColumn.ReadOnly;
                dataColumn.Expression = fromColumn.Expression;
                this.dataTable.Columns.Add(dataColumn);
            }
        }

        /// <summary>
        /// A property whose type is not bindable is skipped through ShouldCreateColumn and gets no
        /// column.
        /// </summary>
        private void CreateColumn(PropertyDescriptor descriptor)
        {
            Type dataType = descriptor.PropertyType;
            string columnName = descriptor.Name;
            if (ShouldCreateColumn(dataType, columnName))
            {
                DataColumnEx dataColumn = new DataColumnEx();
                dataColumn.DataType = Utils.GetUnderlyingType(dataType);
                dataColumn.ColumnName = columnName;
                this.dataTable.Columns.Add(dataColumn);
            }
        }

        /// <summary>
        /// Filters by type only; the name is not consulted, so any property name is accepted.
        /// </summary>
        private bool ShouldCreateColumn(Type fieldType, string fieldName)
        {
            return Utils.IsBindableType(fieldType);
        }

        private void FillData()
        {
            // Added after the schema, so it is the last column; it keeps the source DataRow
            // itself, or DBNull for every other kind of item.
            this.dataTable.Columns.Add(new DataColumnEx("OriginalDataItem", typeof(object)));
            // Iterates through AdvancedEnumerable, so the first item consumed by ParseProperties
            // comes first, followed by the rest of the same enumerator.
            foreach (object item in this.Enumerable)
            {
                DataRow dataRow = this.dataTable.NewRow();
                // The row is added before values are assigned, so each assignment goes to a row
                // that is already in the table.
                this.dataTable.Rows.Add(dataRow);
                if (item is DataRow)
                {
                    dataRow["OriginalDataItem"] = item;
                }
                else
                {
                    dataRow["OriginalDataItem"] = System.DBNull.Value;
                }
                // The cast to DataColumnEx holds because every column this class adds is a
                // DataColumnEx.
                foreach (DataColumnEx column in this.dataTable.Columns)
                {
                    if ("OriginalDataItem" == column.ColumnName)
                        continue;
                    if (item is DataRow)
                    {
                        // DataRow items are read by column name, matching the columns copied from
                        // the first row's table, so rows from another table must have those names.
                        dataRow[column.ColumnName] = (item as DataRow)[column.ColumnName];
                    }
                    else
                    {
                        if (column.IsPrimitive)
                        {
                            dataRow[column.ColumnName] = item;
                        }
                        else
                        {
                            // DBNull is passed as the default value; a null result throws an
                            // exception naming the column and the item's type.
                            object columnValue = PropertyDescriptorFinder.GetPropertyValue(item, column.ColumnName, System.DBNull.Value);
                            if (null == columnValue)
                            {
                                throw new InvalidOperationException(SRErrors.DataItemNoProperty(column.ColumnName, item.GetType()));
                            }
                            dataRow[column.ColumnName] = columnValue;
                        }
                    }
                }
            }
        }

        private PropertyDescriptorCollection GetItemProperties(object source)
        {
            // Only an ITypedList source yields properties here; any other source, including null,
            // returns null and sends ParseProperties to item probing.
            if (null != source && source is ITypedList)
            {
                return ((ITypedList)source).GetItemProperties(new PropertyDescriptor[] { });
            }

            return null;
        }

        private void OnNoBindableProperties()
        {
            throw new InvalidOperationException(SRErrors.DataSourceNoBindableProperties);
        }

        private void FinishedParsingProperties(object dataItemInstance)
        {
        }

        /// <summary>
        /// Caches one AdvancedEnumerator, so every GetEnumerator call returns the same, already
        /// advanced instance, and the items can be walked once.
        /// </summary>
        private sealed class AdvancedEnumerable : IEnumerable
        {
            public AdvancedEnumerable(IEnumerator originalEnumerator, object firstDataItem)
            {
                this.originalEnumerator = originalEnumerator;
                this.firstDataItem = firstDataItem;
            }
            IEnumerator originalEnumerator;
            object firstDataItem;

            IEnumerator currEnumerator = null;

            public IEnumerator GetEnumerator()
            {
                if (null == currEnumerator)
                {
                    currEnumerator = new AdvancedEnumerator(originalEnumerator, firstDataItem);
                }
                return currEnumerator;
            }
        }

        /// <summary>
        /// Yields the stored first item, then continues the partly consumed source enumerator. The
        /// first MoveNext returns true without advancing when a first item is stored. Disposing it
        /// disposes the source enumerator.
        /// </summary>
        private sealed class AdvancedEnumerator : IEnumerator, IDisposable
        {
            public AdvancedEnumerator(IEnumerator originalEnumerator, object firstDataItem)
            {
                this.originalEnumerator = originalEnumerator;
                this.firstDataItem = firstDataItem;
            }

            /// <summary>
            /// isFirstMove tracks whether the stored item has been handed out, and currentIsFirst
            /// keeps Current on it until the next MoveNext. Example with A consumed and B, C left:
            /// MoveNext gives true with Current A; the next MoveNext moves the source to B, then C,
            /// then returns false.
            /// </summary>
            private bool isFirstMove = true;
            private bool currentIsFirst = true;

            private IEnumerator originalEnumerator;
            private object firstDataItem;

            /// <summary>
            /// Only a non-null stored item is replayed; a null first item has already been consumed
            /// from the source enumerator and is not yielded again.
            /// </summary>
            public bool MoveNext()
            {
                if (isFirstMove && null != firstDataItem)
                {
                    isFirstMove = false;
                    return true;
                }
                currentIsFirst = false;
                return originalEnumerator.MoveNext();
            }

            /// <summary>
            /// After a successful Reset the source starts again from its own first item, so the
            /// stored copy is dropped. If Reset throws, the exception is swallowed and the flags
            /// are restored, so the stored item is replayed next while the source stays where it
            /// was.
            /// </summary>
            public void Reset()
            {
                try
                {
                    originalEnumerator.Reset();
                    firstDataItem = null;
                }
                catch
                {
                    isFirstMove = true;
                    currentIsFirst = true;
                }
            }

            /// <summary>
            /// The foreach in FillData calls this when its loop ends, so the source enumerator is
            /// disposed after filling.
            /// </summary>
            public void Dispose()
            {
                if (originalEnumerator is IDisposable)
                {
                    ((IDisposable)originalEnumerator).Dispose();
                }
            }

            public object Current
            {
                get
                {
                    if (currentIsFirst && null != firstDataItem)
                    {
                        return firstDataItem;
                    }
                    return originalEnumerator.Current;
                }
            }
        }
    }
}
