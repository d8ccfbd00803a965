using System.Data;
using System.Collections;
using System.ComponentModel;
using System;
using Telerik.Reporting.Drawing;

namespace Telerik.Reporting.Data
{
    sealed internal class DataSourceHelper
    {
        /// <summary>
        /// Returns the enumerable to bind to, or null when nothing applies. dataMember only matters
        /// for an IListSource that contains list collections.
        /// </summary>
        public static IEnumerable ResolveDataSource(object dataSource, string dataMember)
        {
            // A data adapter is filled into a new DataSet on every call, which runs the adapter's
            // fill each time.
            dataSource = Preprocess(dataSource);
            if (null == dataSource)
                return null;

            // Enumerables are returned as they are, and dataMember is ignored for them.
            if (dataSource is IEnumerable)
            {
                //ADO.NET objects(DataColumn, DataTable, DataSet) implement the IEnumerable interface as 
                //well as they provide a default property. For these types we should respect the data 
                //binding rules only, which are checked first. 
                return (IEnumerable)dataSource;
            }

            //Finally, we deal with special objects 
            IListSource listSource = dataSource as IListSource;
            if (null != listSource)
            {
                IList list = listSource.GetList();
                if (!listSource.ContainsListCollection)
                {
                    //List sources that do not expose list collections
                    return list;
                }

                //We are attempting to resolve ITypedList against a list, determine proper datamember
                ITypedList typedList = list as ITypedList;
                if (null != typedList)
                {
                    // An empty accessor array asks for the properties of the list's items
                    // themselves.
                    PropertyDescriptorCollection propertyDescriptors = typedList.GetItemProperties(new PropertyDescriptor[] { });
                    if (null != propertyDescriptors && propertyDescriptors.Count > 0)
                    {
                        PropertyDescriptor propertyDescriptor = null;
                        if (!string.IsNullOrEmpty(dataMember))
                        {
                            propertyDescriptor = propertyDescriptors.Find(dataMember, true);
                        }
                        else
                        {
                            // With no data member, the first exposed property is used.
                            propertyDescriptor = propertyDescriptors[0];
                        }

                        if (null != propertyDescriptor)
                        {
                            //Extract the value of the property from the first item of the list
                            object firstRow = list[0];
                            // The member's value is read from the list's first item only.
                            object propertyValue = propertyDescriptor.GetValue(firstRow);
                            if (propertyValue is IEnumerable)
                            {
                                //datasource is IListSource, we resolve the data member property to a list
                                return (IEnumerable)propertyValue;
                            }

                            throw new InvalidOperationException(SRErrors.DataSourceNoDataMemberList);
                        }
                    }

                    // Also thrown when the list exposes no item properties at all.
                    throw new InvalidOperationException(SRErrors.DataSourceNoDataMember);
                }
            }

            // Reached for non-enumerable objects, and for list sources whose list is not an
            // ITypedList.
            return null;
        }

        private static object Preprocess(object dataSource)
        {
            if (dataSource is IDataAdapter)
            {
                DataSet dataSet = new DataSet();
                ((IDataAdapter)dataSource).Fill(dataSet);
                return dataSet;
            }

            return dataSource;
        }
    }
}
