/*
 * Reads, saves, copies and deletes rows of the accounts table and the credentials that belong to
 * each account. Save writes one account row through SQL2.SaveRow keyed by GUID, and the
 * getAccounts overloads build SELECTs filtered by scheme and group. DuplicateCredentials copies
 * credentials from old to new account GUIDs, matching them by list position. Both removal entry
 * points go through RemoveAccounts, which clears credentials before accounts. The table names are
 * resolved once in static fields and read by the parameterized queries and the removal.
 */
using Microsoft.VisualBasic;
using System.Collections;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data;
using System.Text;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;
using Structures;

public partial class Queries2
{
    public partial class Accounts
    {
        /// <summary>
        /// Resolved once, when the static fields of Accounts are first initialized; a later change
        /// in what DB.GetTableName returns is not seen through these fields.
        /// </summary>
        static string tableNameGroups = DB.GetTableName(dbTables.Groups);
        static string tableNameAccounts = DB.GetTableName(dbTables.Accounts);
        static string tableNameCredentials = DB.GetTableName(dbTables.Credentials);

        /// <summary>
        /// Builds the field list for one accounts row and hands it to SQL2.SaveRow, with GUID as
        /// the key field and accountGUID as its value; pollIndex is stored as the int value of the
        /// Polls enum.
        /// </summary>
        public static bool Save(string accountGUID, string schemeGUID, string groupGUID,
            int active, string description, Polls pollIndex, string intUsername, string intPassword, string pcInfo, 
            string costUnit, bool saveIntPassword, int deleted, bool saveDeleted)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("GUID", accountGUID));
            aParams.Add(new SQL2.FieldValue("SchemeGUID", schemeGUID));
            aParams.Add(new SQL2.FieldValue("GroupGUID", groupGUID));
            aParams.Add(new SQL2.FieldValue("active", active));
            aParams.Add(new SQL2.FieldValue("description", description));
            aParams.Add(new SQL2.FieldValue("pollIndex", (int)pollIndex));           
            aParams.Add(new SQL2.FieldValue("intUsername", intUsername));
            // With saveIntPassword false the intPassword column is left out of the field list, so
            // the password argument is not written at all.
            if (saveIntPassword)
                aParams.Add(new SQL2.FieldValue("intPassword", intPassword));
            aParams.Add(new SQL2.FieldValue("pcInfo", pcInfo));
            aParams.Add(new SQL2.FieldValue("CostUnit", costUnit));
            // Deleted follows the same pattern: it is written only when saveDeleted is true.
            if (saveDeleted)
            {
                aParams.Add(new SQL2.FieldValue("deleted", deleted));
            }            
            return SQL2.SaveRow(DB.GetTableName(dbTables.Accounts), aParams, "GUID", accountGUID, false);
        }
        /// <summary>
        /// Returns every column of the accounts of one scheme and one group, deleted ones included
        /// and in no set order; both GUIDs go into quoted literals after EscapeSqlValue doubles
        /// their single quotes.
        /// </summary>
        public static DataTable getAccounts(string schemeGUID, string groupGUID)
        {
            StringBuilder sbFilter = new StringBuilder();
            sbFilter.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID='{1}' AND GroupGUID='{2}'",
                DB.GetTableName(dbTables.Accounts), EscapeSqlValue(schemeGUID), EscapeSqlValue(groupGUID));
            return SQL2.GetDataTable(sbFilter.ToString());
        }
        /// <summary>
        /// Returns the scheme's accounts, of one group or (groupGUID "") of all groups, as the
        /// table Accounts with the value/name table Polls. When deletedAccounts is true only
        /// accounts that are not deleted are kept; alphaIndex filters the field that filter names.
        /// An optional blank first row, with an empty GUID and an empty description, is added.
        /// </summary>
        public static DataSet getAccounts(string schemeGUID, string groupGUID, bool addEmptyRow, bool deletedAccounts,
            string alphaIndex, Consts.Filter.Accounts filter)
        {
            // values collects the parameter values added by SqlParam and AlphaIndexFilter while
            // the SQL is built, and is passed with the finished SQL to SqlTable.
            ArrayList values = new ArrayList();
            StringBuilder sbFilter = new StringBuilder();
            sbFilter.AppendFormat("SELECT * FROM {0} WHERE SchemeGUID={1}", tableNameAccounts, SqlParam(values, schemeGUID));
            // An empty groupGUID adds no group condition, so the accounts of every group of the
            // scheme come back; Groups.getGroups calls it that way.
            if (groupGUID != "")
                sbFilter.AppendFormat(" AND GroupGUID={0}", SqlParam(values, groupGUID));
            if (deletedAccounts)
                sbFilter.Append(" AND Deleted=0");
            // The filter enum's name is passed as the column for the alpha index condition.
            sbFilter.Append(AlphaIndexFilter(filter.ToString(), alphaIndex, values));
            sbFilter.Append(" ORDER BY description");
            DataTable dAccounts = SqlTable(sbFilter.ToString(), values.ToArray());
            // boolActive is a bool copy of the int active column; Convert.ToBoolean maps 0 to
            // false and any other number to true.
            dAccounts.Columns.Add(new DataColumn("boolActive", typeof(bool)));
            foreach (DataRow row in dAccounts.Rows)
                row["boolActive"] = System.Convert.ToBoolean(row["active"]);
            // The blank row is inserted after the bool column is filled, so its boolActive stays
            // null, and at index 0, so it stays first whatever the ORDER BY gave.
            if (addEmptyRow)
            {
                DataRow newRow = dAccounts.NewRow();
                newRow["GUID"] = "";
                newRow["description"] = "";
                newRow["Deleted"] = 0;
                dAccounts.Rows.InsertAt(newRow, 0);
            }
            DataSet dSet = new DataSet();
            dAccounts.TableName = "Accounts";
            dSet.Tables.Add(dAccounts);
            // Polls is built from the enum, next to the accounts, so pollIndex values can be
            // matched to names.
            dSet.Tables.Add(EnumTable(typeof(Polls), "Polls"));
            return dSet;
        }
        /// <summary>
        /// Copies the credentials of each old account to the new account at the same index.
        /// </summary>
        public static bool DuplicateCredentials(ArrayList oldAccountGUIDs, ArrayList newAccountGUIDs)
        {
            ArrayList aCredentials = new ArrayList();
            ArrayList values = new ArrayList();
            // InList supplies the IN list for oldAccountGUIDs and adds their values to values.
            string sql = string.Format("SELECT * FROM {0} WHERE AccountGUID IN ({1})", tableNameCredentials, InList(oldAccountGUIDs, values));
            foreach (DataRow row in SqlTable(sql, values.ToArray()).Rows)
            {
                ArrayList aParams = new ArrayList();
                // The new owner is the newAccountGUIDs entry at the position of the row's
                // AccountGUID in oldAccountGUIDs: with old [A, B] and new [X, Y], a credential of
                // B is saved under Y. Both lists must have the same length and order.
                aParams.Add(new SQL2.FieldValue("AccountGUID", newAccountGUIDs[oldAccountGUIDs.IndexOf(row["AccountGUID"])]));
                aParams.Add(new SQL2.FieldValue("CredentialsIndex", row["CredentialsIndex"]));
                aParams.Add(new SQL2.FieldValue("DisplayName", row["DisplayName"]));
                aParams.Add(new SQL2.FieldValue("Username", row["Username"]));
                aParams.Add(new SQL2.FieldValue("AuthUsername", row["AuthUsername"]));
                aParams.Add(new SQL2.FieldValue("Password", row["Password"]));
                aCredentials.Add(aParams);
            }
            // With no credentials found nothing is saved and the result is true; otherwise the
            // result is that of SaveMultiRow. No GUID value is given for the new rows.
            int savedRows = 0;
            return aCredentials.Count == 0 || SQL2.SaveMultiRow(tableNameCredentials, aCredentials, "GUID", typeof(string), ref savedRows);
        }
        /// <summary>
        /// Deletes the group's accounts and their credentials.
        /// </summary>
        public static bool RemoveAccounts_FromGroup(string groupGUID)
        {
            return RemoveAccounts("Queries.Accounts.RemoveAccounts_FromGroup()", "GroupGUID", groupGUID);
        }
        /// <summary>
        /// Deletes the scheme's accounts and their credentials.
        /// </summary>
        public static bool RemoveAccounts_FromScheme(string schemeGUID)
        {
            return RemoveAccounts("Queries.Accounts.RemoveAccounts_FromScheme()", "SchemeGUID", schemeGUID);
        }
        /// <summary>
        /// field goes into the SQL as a column name, not as a parameter; the two callers pass
        /// GroupGUID or SchemeGUID.
        /// </summary>
        private static bool RemoveAccounts(string callerFunction, string field, string value)
        {
            // SQL2.CallerFunction is shared static state and is set before either statement runs.
            SQL2.CallerFunction = callerFunction;
            // Credentials are deleted first because they are found through the accounts subquery;
            // deleting the accounts first would leave that subquery empty and the credentials in
            // place.
            RunSql(command => command.ExecuteNonQuery(), string.Format("DELETE FROM {0} WHERE AccountGUID IN (SELECT GUID FROM {1} WHERE {2}=@p0)",
                tableNameCredentials, tableNameAccounts, field), value);
            // Only the result of the accounts delete is returned; the outcome of the credentials
            // delete is not checked.
            return Common.DELETE_FROM_TABLE(callerFunction, dbTables.Accounts, value, field);
        }
    }
}
