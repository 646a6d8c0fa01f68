using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;

public partial class Queries2
{
    /// <summary>
    /// A value/name table of an enum's members, as the grids bind their drop-down columns.
    /// </summary>
    private static DataTable EnumTable(Type enumType, string tableName)
    {
        DataTable dTable = new DataTable(tableName);
        dTable.Columns.Add("value", typeof(int));
        dTable.Columns.Add("name", typeof(string));
        foreach (object value in Enum.GetValues(enumType))
            dTable.Rows.Add(Convert.ToInt32(value), value.ToString());
        return dTable;
    }

    /// <summary>
    /// The condition of the alpha index: empty gives none, otherwise the field starts with the
    /// index. For example, B on description gives " AND description LIKE 'B%'".
    /// </summary>
    private static string AlphaIndexFilter(string field, string alphaIndex)
    {
        if (string.IsNullOrEmpty(alphaIndex))
            return "";
        return string.Format(" AND {0} LIKE '{1}%'", field, EscapeSqlValue(alphaIndex));
    }

    /// <summary>
    /// A quoted, escaped list of values for an IN (...) condition. An empty list gives '' so the
    /// condition stays valid and matches nothing.
    /// </summary>
    private static string InList(IEnumerable values)
    {
        ArrayList quoted = new ArrayList();
        if (values != null)
            foreach (object value in values)
                quoted.Add(string.Format("'{0}'", EscapeSqlValue(Convert.ToString(value))));
        if (quoted.Count == 0)
            quoted.Add("''");
        return HelpersBrileVia.Common.ArrayToString(quoted, ",");
    }

    public class Common
    {
        /// <summary>
        /// Deletes the rows of the table whose field holds the value. The caller's name goes to the
        /// DB log when SQL2 writes one.
        /// </summary>
        public static bool DELETE_FROM_TABLE(string callerFunction, dbTables dbTable, string value, string field)
        {
            SQL2.CallerFunction = callerFunction;
            return SQL2.DELETE_FROM_TABLE(DB.GetTableName(dbTable), value, field);
        }

        /// <summary>
        /// True when a row other than GUID holds the value in the field, deleted rows included. A
        /// string value is quoted; any other type is written as it is.
        /// </summary>
        public static bool ExistingValue(string GUID, dbTables dbTable, string field, object value, Type fieldType)
        {
            string sqlValue = fieldType == typeof(string)
                ? string.Format("'{0}'", EscapeSqlValue(Convert.ToString(value)))
                : Convert.ToString(value, CultureInfo.InvariantCulture);
            string condition = string.Format("{0}={1} AND GUID<>'{2}'", field, sqlValue, EscapeSqlValue(GUID));
            return SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(dbTable), condition) > 0;
        }

        public static bool SetAsDeleted(dbTables dbTable, string value, string field)
        {
            return SetDeleted(dbTable, value, field, 1);
        }

        public static bool SetAsRestored(dbTables dbTable, string value, string field)
        {
            return SetDeleted(dbTable, value, field, 0);
        }

        private static bool SetDeleted(dbTables dbTable, string value, string field, int deleted)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("Deleted", deleted));
            return SQL2.SaveRow(DB.GetTableName(dbTable), aParams, field, value, false);
        }
    }
}
