using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

namespace DataLog
{
    public static class CustomLINQtoDataSetMethods
    {
        /// <summary>
        /// Appends one column to table and fills it from the items: each item's first member is
        /// the primary key of its row (a row is added when none has it), its second member the
        /// value for the new column.
        /// </summary>
        public static DataTable CopyToDataTable<T>(IEnumerable<T> source, DataTable table, LoadOption options)
        {
            PropertyInfo[] members = typeof(T).GetProperties();
            Type valueType = Nullable.GetUnderlyingType(members[1].PropertyType) ?? members[1].PropertyType;
            DataColumn column = table.Columns.Add(members[1].Name + table.Columns.Count, valueType);
            foreach (T item in source)
            {
                object key = members[0].GetValue(item, null);
                DataRow row = table.Rows.Find(key);
                if (row == null)
                {
                    row = table.NewRow();
                    row[table.PrimaryKey[0]] = key;
                    table.Rows.Add(row);
                }
                row[column] = members[1].GetValue(item, null) ?? DBNull.Value;
                if (options == LoadOption.OverwriteChanges)
                    row.AcceptChanges();
            }
            return table;
        }
    }
}
