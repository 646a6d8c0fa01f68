using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;
using Devart.Data.Universal;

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
    /// index, taken as a parameter. For example, B on description gives " AND description LIKE @p0"
    /// with the value B% added to values.
    /// </summary>
    private static string AlphaIndexFilter(string field, string alphaIndex, ArrayList values)
    {
        if (string.IsNullOrEmpty(alphaIndex))
            return "";
        return string.Format(" AND {0} LIKE {1}", field, SqlParam(values, alphaIndex + "%"));
    }

    /// <summary>
    /// The placeholders of an IN (...) condition, each value added to values. An empty list gives
    /// one empty string so the condition stays valid and matches nothing.
    /// </summary>
    private static string InList(IEnumerable list, ArrayList values)
    {
        ArrayList names = new ArrayList();
        if (list != null)
            foreach (object value in list)
                names.Add(SqlParam(values, Convert.ToString(value)));
        if (names.Count == 0)
            names.Add(SqlParam(values, ""));
        return HelpersBrileVia.Common.ArrayToString(names, ",");
    }

    /// <summary>
    /// Adds the value to values and returns its placeholder: @p0 for the first, @p1 for the next.
    /// </summary>
    private static string SqlParam(ArrayList values, object value)
    {
        values.Add(value);
        return "@p" + (values.Count - 1);
    }

    /// <summary>
    /// Runs the SQL on the site's DB connection with values[i] as the parameter @pi, as SQL2 runs
    /// its own queries: with no open connection it runs nothing and gives the default of T.
    /// </summary>
    private static T RunSql<T>(Func<UniCommand, T> run, string sql, params object[] values)
    {
        using (UniConnection conn = SQL2.GetDbConnection(true))
        {
            if (conn == null || conn.State != ConnectionState.Open)
                return default(T);
            using (UniCommand command = new UniCommand(sql, conn))
            {
                for (int i = 0; i < values.Length; i++)
                {
                    DbParameter parameter = command.CreateParameter();
                    parameter.ParameterName = "@p" + i;
                    parameter.Value = values[i];
                    command.Parameters.Add(parameter);
                }
                return run(command);
            }
        }
    }

    /// <summary>
    /// The rows of a SELECT with parameters, read as SQL2.GetDataTable reads them: empty values
    /// become their type's empty value and, on SQLite, date columns (Julian day numbers) become
    /// dates, moved to the end.
    /// </summary>
    private static DataTable SqlTable(string sql, params object[] values)
    {
        DataTable dTable = new DataTable();
        RunSql(command =>
        {
            using (DbDataReader reader = command.ExecuteReader())
            {
                for (int i = 0; i < reader.FieldCount; i++)
                    dTable.Columns.Add(reader.GetName(i), reader.GetFieldType(i));
                object[] row = new object[reader.FieldCount];
                while (reader.Read())
                {
                    reader.GetValues(row);
                    dTable.Rows.Add(row);
                }
            }
            return true;
        }, sql, values);
        dTable.AcceptChanges();
        foreach (DataRow row in dTable.Rows)
            foreach (DataColumn col in dTable.Columns)
                row[col] = HelpersBrileVia.Common.NotNullValue(row[col], col.DataType);
        if (SQL2.GetDbType() != SQL2.dbTypes.sqlite)
            return dTable;
        foreach (DataColumn col in new ArrayList(dTable.Columns))
        {
            string name = col.ColumnName.ToLower();
            if (col.DataType != typeof(double) || !(name.Contains("timestamp") || name.Contains("date") || name == "lastlogin" || name == "validuntil"))
                continue;
            DataColumn dateCol = dTable.Columns.Add("TEMP_COL_" + col.ColumnName, typeof(DateTime));
            foreach (DataRow row in dTable.Rows)
                row[dateCol] = Converts.JulianToDate(Convert.ToDouble(row[col]));
            dTable.Columns.Remove(col);
            dateCol.ColumnName = col.ColumnName;
        }
        return dTable;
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
            object sqlValue = fieldType == typeof(string) ? Convert.ToString(value) : value;
            string sql = string.Format("SELECT COUNT(*) FROM {0} WHERE {1}=@p0 AND GUID<>@p1", DB.GetTableName(dbTable), field);
            return Convert.ToInt32(RunSql(command => command.ExecuteScalar(), sql, sqlValue, GUID)) > 0;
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
