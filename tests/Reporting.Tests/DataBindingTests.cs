/*
 * Tests the data side of report binding: grouping with aggregates and formats rendered to HTML,
 * FieldInfo parsing, folding a group with DataSetHelper, turning objects, rows and plain values
 * into a DataTable with DataTableFromEnumerable, and resolving data sources and data members with
 * DataSourceHelper. The report tests build sections with the statically imported builders, render
 * them with HtmlRenderingExtension and compare VisibleText of the first stream, so they check the
 * order of text and not the markup. The sales table used throughout has five rows with Region,
 * City and Amount columns.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using Regex = System.Text.RegularExpressions.Regex;
using RegexOptions = System.Text.RegularExpressions.RegexOptions;
using Mono.Data.Sqlite;
using Telerik.Reporting;
using Telerik.Reporting.Data;
using Telerik.Reporting.HtmlRendering;
using Xunit;
using static Reporting.Tests.TestReports;

namespace Reporting.Tests
{
    public class DataBindingTests
    {
        /// <summary>
        /// The visible text of an HTML page, in order, one space between texts.
        /// </summary>
        internal static string VisibleText(string html)
        {
            // Text before the body, such as styles in the head, is cut off. If there is no
            // "<body", IndexOf returns -1 and Substring throws.
            string body = html.Substring(html.IndexOf("<body"));
            // Scripts are removed before tags are stripped, so that script text such as page data
            // never counts as visible text. Singleline lets a script span several lines.
            body = Regex.Replace(body, "<script.*?</script>", " ", RegexOptions.Singleline);
            // Each tag becomes a space before whitespace collapses, so adjacent cells stay apart:
            // "<td>Region East</td><td>City Albany</td>" turns into "Region East City Albany".
            return Regex.Replace(Regex.Replace(body, "<[^>]+>", " "), @"\s+", " ").Trim();
        }

        private static TextBox Bound(string dataField, string format)
        {
            // The static text is empty, so only the bound field value shows. The format wraps that
            // value, for example "Total {0:0.00}" with 14.5 gives "Total 14.50".
            TextBox textBox = Text(string.Empty, 0, 0, 200, 20, dataField);
            textBox.Format = format;
            return textBox;
        }

        private static Group NewGroup(string field, GroupHeaderSection header, GroupFooterSection footer)
        {
            Group group = new Group();
            // The group sorts on its own key, so groups come out in key order: East before West,
            // and Albany before Boston.
            group.Grouping.Add(new GroupExpression(field));
            group.Sorting.Add(new SortExpression(field));
            group.GroupHeader = header;
            group.GroupFooter = footer;
            return group;
        }

        [Fact]
        public void NestedGroupsOverADataTableRenderSortedWithAggregatesAndFormats()
        {
            GroupHeaderSection regionHeader = Section<GroupHeaderSection>(20, Bound("Region", "Region {0}"));
            // count(City) counts the rows in each region, which gives 2 for East and 3 for West.
            GroupFooterSection regionFooter = Section<GroupFooterSection>(20, Bound("count(City)", "Count {0}"));
            GroupHeaderSection cityHeader = Section<GroupHeaderSection>(20, Bound("City", "City {0}"));
            GroupFooterSection cityFooter = Section<GroupFooterSection>(20, Bound("sum(Amount)", "Total {0:0.00}"));
            DetailSection detail = Section<DetailSection>(20, Bound("Amount", "{0:0.00}"));
            Report report = Report(1000, regionHeader, regionFooter, cityHeader, cityFooter, detail);
            // Region comes before City in the list, and that order alone makes City the inner
            // group; the SubGroups assertion below confirms that no explicit nesting is used.
            report.Groups.AddRange(new Group[] { NewGroup("Region", regionHeader, regionFooter), NewGroup("City", cityHeader, cityFooter) });
            report.DataSource = Sales();

            string text = VisibleText(Render(new HtmlRenderingExtension(), report).Text(0));

            // The expected text is built with string.Format and the same patterns, so the decimal
            // separator matches the current culture as the renderer does. Seattle has two amounts,
            // 10.5 and 4, so its total is 14.5. The West count of 3 is Portland's one row plus
            // Seattle's two.
            Assert.Equal(string.Format("Region East City Albany {0:0.00} Total {0:0.00} City Boston {1:0.00} Total {1:0.00} Count 2 " +
                "Region West City Portland {2:0.00} Total {2:0.00} City Seattle {3:0.00} {4:0.00} Total {5:0.00} Count 3",
                1m, 7m, 2.25m, 10.5m, 4m, 14.5m), text);
            Assert.Equal(2, report.Groups.Count);
            Assert.Empty(report.Groups[0].SubGroups);
        }

        [Fact]
        public void ReportWithoutGroupsHasOneDetailPerItemAndWithoutDataItsDetailOnce()
        {
            // With no data source the detail prints once with its static text. Once data is bound,
            // the field value replaces the text, and the null City of the second sale prints
            // nothing rather than "no data".
            TextBox city = Text("no data", 0, 0, 200, 20, "City");
            Report report = Report(1000, Section<DetailSection>(20, city));
            Assert.Equal("no data", VisibleText(Render(new HtmlRenderingExtension(), report).Text(0)));

            report.DataSource = new List<Sale> { new Sale { City = "Oslo" }, new Sale { City = null } };
            Assert.Equal("Oslo", VisibleText(Render(new HtmlRenderingExtension(), report).Text(0)));
        }

        [Fact]
        public void FieldInfoParsesNamesAggregatesAndAliases()
        {
            // A plain field keeps its name as alias and has no aggregate, while an aggregate
            // without alias gets one built as aggregate + "of" + name, such as "maxofAmount". The
            // aggregate name is lowercased, surrounding spaces are trimmed, and a nested aggregate
            // throws.
            FieldInfo plain = FieldInfo.Parse("Amount");
            FieldInfo aliased = FieldInfo.Parse(" sum(Amount) Total ");
            FieldInfo aggregate = FieldInfo.Parse("Max(Amount)");

            Assert.Equal(new[] { "Amount", "Amount", "" }, new[] { plain.FieldName, plain.FieldAlias, plain.Aggregate });
            Assert.Equal(new[] { "Amount", "Total", "sum" }, new[] { aliased.FieldName, aliased.FieldAlias, aliased.Aggregate });
            Assert.Equal(new[] { "Amount", "maxofAmount", "max" }, new[] { aggregate.FieldName, aggregate.FieldAlias, aggregate.Aggregate });
            Assert.Throws<ArgumentException>(() => FieldInfo.Parse("sum(max(Amount))"));
        }

        /// <summary>
        /// The column holds DBNull, 3, 1, DBNull, 2. sum, min and max skip the nulls (3+1+2 = 6,
        /// min 1, max 3). count counts all 5 rows, and first returns the null from the first row,
        /// so those two do not skip DBNull.
        /// </summary>
        [Theory]
        [InlineData("count", 5)]
        [InlineData("first", null)]
        [InlineData("last", 2)]
        [InlineData("sum", 6)]
        [InlineData("min", 1)]
        [InlineData("max", 3)]
        public void AggregatesFoldAGroupSkippingDBNull(string aggregate, object expected)
        {
            DataTable table = new DataTable();
            table.Columns.Add("Key", typeof(string));
            table.Columns.Add("Value", typeof(int));
            // The order of these values matters for the first and last cases.
            foreach (object value in new object[] { DBNull.Value, 3, 1, DBNull.Value, 2 })
            {
                table.Rows.Add("k", value);
            }
            FieldInfoCollection fields = new FieldInfoCollection();
            fields.Add(FieldInfo.Parse(aggregate + "(Value) Result"));
            FieldInfoCollection groupBy = new FieldInfoCollection();
            groupBy.Add(FieldInfo.Parse("Key"));

            // Every row has the key "k", so the fold gives a single group row, and its aggregate
            // lands in the "Result" alias column.
            GroupTable groups = new DataSetHelper(false).SelectGroupByInto("Groups", table, fields, groupBy, new FieldInfoCollection());

            Assert.Equal(1, groups.Rows.Count);
            // InlineData cannot hold DBNull.Value, so a null expectation stands for it here.
            Assert.Equal(expected ?? DBNull.Value, groups.Rows[0]["Result"]);
        }

        /// <summary>
        /// Units is a Nullable int and becomes an int column. History, a List&lt;int&gt;, is not a
        /// simple bindable type, so it gets no column.
        /// </summary>
        public class Sale
        {
            public string City { get; set; }
            public int? Units { get; set; }
            public List<int> History { get; set; }
        }

        [Fact]
        public void DataTableFromEnumerableReadsObjectsRowsValuesAndEmptyLists()
        {
            // The second Sale has only nulls, and they become DBNull in its row.
            DataTable objects = new DataTableFromEnumerable(new List<Sale> { new Sale { City = "Oslo", Units = 3 }, new Sale() }, false).GetDataTable();
            // Besides the bindable properties, an OriginalDataItem column is appended last.
            Assert.Equal(new[] { "City", "Units", "OriginalDataItem" }, Columns(objects));
            Assert.Equal(typeof(int), objects.Columns["Units"].DataType);
            Assert.Equal(new object[] { "Oslo", 3, DBNull.Value, DBNull.Value }, new[] { objects.Rows[0][0], objects.Rows[0][1], objects.Rows[1][0], objects.Rows[1][1] });

            DataTable sales = Sales();
            // For DataRows the columns come from the rows' table, and OriginalDataItem holds the
            // very same DataRow instance, as Assert.Same checks.
            DataTable rows = new DataTableFromEnumerable(new ArrayList(sales.Rows), false).GetDataTable();
            Assert.Equal(new[] { "Region", "City", "Amount", "OriginalDataItem" }, Columns(rows));
            Assert.Equal(5, rows.Rows.Count);
            Assert.Same(sales.Rows[1], rows.Rows[1]["OriginalDataItem"]);
            Assert.Equal(Columns(rows), Columns(new DataTableFromEnumerable(sales.Rows, false).GetDataTable()));
            Assert.Equal(5, new DataTableFromEnumerable(new List<DataRow>(sales.Select()), false).GetDataTable().Rows.Count);

            // Plain values have no properties to read, so each value fills a single "Item" column.
            DataTable values = new DataTableFromEnumerable(new ArrayList { 4, 5 }, false).GetDataTable();
            Assert.Equal(new[] { "Item", "OriginalDataItem" }, Columns(values));
            Assert.Equal(5, values.Rows[1]["Item"]);

            // An empty typed list still yields the columns of its element type, with no rows.
            DataTable empty = new DataTableFromEnumerable(new List<Sale>(), false).GetDataTable();
            Assert.Equal(new[] { "City", "Units", "OriginalDataItem" }, Columns(empty));
            Assert.Equal(0, empty.Rows.Count);

            // An object with no bindable properties cannot form a table and throws.
            Assert.Throws<InvalidOperationException>(() => new DataTableFromEnumerable(new ArrayList { new object() }, false).GetDataTable());
        }

        private static string[] Columns(DataTable table)
        {
            List<string> names = new List<string>();
            foreach (DataColumn column in table.Columns)
            {
                names.Add(column.ColumnName);
            }
            return names.ToArray();
        }

        /// <summary>
        /// A list source whose list is a data view, so its data members are the view's columns.
        /// </summary>
        private class ViewSource : IListSource
        {
            private DataView view;

            public ViewSource(DataView view)
            {
                this.view = view;
            }

            public bool ContainsListCollection
            {
                get { return true; }
            }

            public IList GetList()
            {
                return this.view;
            }
        }

        [Fact]
        public void DataSourceHelperResolvesAdaptersListSourcesAndDataMembers()
        {
            // An in-memory SQLite database is used, so the test needs no file. The adapter's query
            // is filled into two rows.
            SqliteConnection connection = new SqliteConnection("Data Source=:memory:");
            connection.Open();
            IEnumerable filled = DataSourceHelper.ResolveDataSource(new SqliteDataAdapter("SELECT 'Oslo' AS City UNION ALL SELECT 'Rome'", connection), null);
            Assert.Equal(2, new DataTableFromEnumerable(filled, false).GetDataTable().Rows.Count);

            DataSet dataSet = new DataSet();
            dataSet.Tables.Add(Sales());
            dataSet.Tables.Add("Second").Columns.Add("Name");
            // With no data member a DataSet resolves to its first table's view (five sales), and
            // with a table name it resolves to that table. For a DataTable the member is ignored.
            Assert.Equal(5, ((DataView)DataSourceHelper.ResolveDataSource(dataSet, null)).Count);
            Assert.Equal("Second", ((DataView)DataSourceHelper.ResolveDataSource(dataSet, "Second")).Table.TableName);
            Assert.Equal(5, ((DataView)DataSourceHelper.ResolveDataSource(Sales(), "ignored")).Count);

            ViewSource source = new ViewSource(Sales().DefaultView);
            // An unknown member and a member that exists but holds no list fail with two different
            // messages.
            Exception noMember = Assert.Throws<InvalidOperationException>(() => DataSourceHelper.ResolveDataSource(source, "Missing"));
            Exception noList = Assert.Throws<InvalidOperationException>(() => DataSourceHelper.ResolveDataSource(source, "Amount"));
            Assert.Equal(SRErrors.DataSourceNoDataMember, noMember.Message);
            Assert.Equal(SRErrors.DataSourceNoDataMemberList, noList.Message);
        }
    }
}
