/*
 * Saves, lists, copies and deletes rows of the groups table of a scheme. Save writes one group row
 * by GUID. The getGroups overloads return the groups either alone or in a DataSet, together with
 * the scheme's accounts and the Polls table taken from Accounts.getAccounts. duplicateGroup copies
 * a group and its non-deleted accounts, then copies their credentials through
 * Accounts.DuplicateCredentials, passing it parallel old and new account GUID lists. RemoveGroup
 * deletes the group row and then its accounts with their credentials.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;
using Structures;

public partial class Queries2
{
    /// <summary>
    /// Nested in Queries2, so it calls the private EscapeSqlValue and refers to the sibling
    /// Accounts class by its short name.
    /// </summary>
    public class Groups
    {
        /// <summary>
        /// Same pattern as Accounts.Save: pollIndex is stored as its int value, and Deleted is
        /// written only when saveDeleted is true; the @ prefix lets the keyword params serve as a
        /// parameter name.
        /// </summary>
        public static bool Save(string groupGUID, string schemeGUID, int active, string description,
            int priorPoll, Polls pollIndex, string @params, int deleted, bool saveDeleted)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("GUID", groupGUID));
            aParams.Add(new SQL2.FieldValue("SchemeGUID", schemeGUID));
            aParams.Add(new SQL2.FieldValue("active", active));
            aParams.Add(new SQL2.FieldValue("description", description));
            aParams.Add(new SQL2.FieldValue("priorPoll", priorPoll));
            aParams.Add(new SQL2.FieldValue("pollIndex", (int)pollIndex));
            aParams.Add(new SQL2.FieldValue("params", @params));
            if (saveDeleted)
            {
                aParams.Add(new SQL2.FieldValue("Deleted", deleted));
            }            
            return SQL2.SaveRow(DB.GetTableName(dbTables.Groups), aParams, "GUID", groupGUID, false);
        }
        /// <summary>
        /// Deleted groups are always left out here, unlike the DataSet overload, where this depends
        /// on a flag. The optional blank row goes in at index 0 with an empty GUID and description
        /// and Deleted 0; its other columns stay null.
        /// </summary>
        public static DataTable getGroups(string schemeGUID, bool addEmptyRow)
        {
            string sql = "";
            sql = "SELECT * FROM " + DB.GetTableName(dbTables.Groups);
            sql = sql + " WHERE SchemeGUID='" + EscapeSqlValue(schemeGUID) + "'";
            sql = sql + " AND Deleted=0";
            DataTable dTable = SQL2.GetDataTable(sql);
            if (addEmptyRow)
            {
                DataRow newRow = dTable.NewRow();
                newRow["GUID"] = "";
                newRow["description"] = "";
                newRow["Deleted"] = 0;
                dTable.Rows.InsertAt(newRow, 0);
            }
            return dTable;
        }
        public static DataSet getGroups(string schemeGUID, bool deletedGroups, bool deletedAccounts, string alphaIndex, Consts.Filter.Accounts filter)
        {
            string sql = "";
            DataSet dSet = new DataSet();
            sql = "SELECT * FROM " + DB.GetTableName(dbTables.Groups);
            sql = sql + " WHERE SchemeGUID='" + EscapeSqlValue(schemeGUID) + "'";
            if (deletedGroups)
                sql = sql + " AND Deleted=0";
            DataTable dGroups = SQL2.GetDataTable(sql);
            // boolActive and boolPriorPoll are bool copies of the int flags; any non-zero value
            // becomes true.
            dGroups.Columns.Add(new DataColumn("boolActive", typeof(bool)));
            dGroups.Columns.Add(new DataColumn("boolPriorPoll", typeof(bool)));
            foreach (DataRow row in dGroups.Rows)
            {
                row["boolActive"] = Convert.ToBoolean(row["active"]);
                row["boolPriorPoll"] = Convert.ToBoolean(row["priorPoll"]);
            }
            // Asks for the accounts of every group of the scheme, filtered only by
            // deletedAccounts, alphaIndex and filter; deletedGroups does not affect them, so
            // accounts of deleted groups can still appear.
            DataSet dAccounts = Accounts.getAccounts(schemeGUID, "", false, deletedAccounts, alphaIndex, filter);
            dSet.Tables.Add(dGroups);
            // Copies are added because a DataTable that already belongs to one DataSet cannot be
            // added to another.
            dSet.Tables.Add(dAccounts.Tables["Accounts"].Copy());
            dSet.Tables.Add(dAccounts.Tables["Polls"].Copy());
            // Tables are renamed by position, so the three Add calls must stay in the order
            // Groups, Accounts, Polls.
            dSet.Tables[0].TableName = "Groups";
            dSet.Tables[1].TableName = "Accounts";
            dSet.Tables[2].TableName = "Polls";
            return dSet;
        }
        /// <summary>
        /// Returns true whether or not the group exists; when it is not found, nothing is written.
        /// </summary>
        public static bool duplicateGroup(string groupGUID)
        {
            DataRow drow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(dbTables.Groups), groupGUID, "GUID", "");
            if (drow != null)
            {
                string schemeGUID = Convert.ToString(drow["SchemeGUID"]);
                string newGroupGUID = HelpersBrileVia.Common.NewGUID(32);
                // The copy keeps the source's scheme, flags, poll settings and params, and also
                // its deleted value because saveDeleted is true; " (BIS)" is appended to its
                // description.
                string description = drow["description"] + " (BIS)";
                Save(newGroupGUID, schemeGUID, Convert.ToInt32(drow["active"]), description,
                    Convert.ToInt32(drow["priorPoll"]), (Polls)Convert.ToInt32(drow["pollIndex"]), Convert.ToString(drow["params"]), Convert.ToInt32(drow["deleted"]), true);
                string tableAccounts = DB.GetTableName(dbTables.Accounts);
                // Only the source group's accounts that are not deleted are copied.
                string filterAccounts = string.Format("GroupGUID='{0}' AND Deleted=0", EscapeSqlValue(groupGUID));
                ArrayList oldAccountGUIDs = new ArrayList();
                ArrayList newAccountGUIDs = new ArrayList();
                ArrayList aAccountsParams = new ArrayList();
                foreach (DataRow row in SQL2.SELECT_FROM_TABLE(tableAccounts, filterAccounts, SQL2.dbTypes.sqlServer).Rows)
                {
                    string newAccountGUID = HelpersBrileVia.Common.NewGUID(32);
                    // oldAccountGUIDs and newAccountGUIDs grow together, one pair per row, so
                    // index i of one list matches index i of the other, as DuplicateCredentials
                    // requires.
                    oldAccountGUIDs.Add(row["GUID"]);
                    newAccountGUIDs.Add(newAccountGUID);
                    ArrayList aThisAccountParams = new ArrayList();
                    // Each copy gets a fresh GUID and the new group, and keeps its scheme and
                    // other fields; Deleted is not in the field list.
                    aThisAccountParams.Add(new SQL2.FieldValue("GUID", newAccountGUID));
                    aThisAccountParams.Add(new SQL2.FieldValue("SchemeGUID", row["schemeGUID"]));
                    aThisAccountParams.Add(new SQL2.FieldValue("GroupGUID", newGroupGUID));
                    aThisAccountParams.Add(new SQL2.FieldValue("active", row["active"]));
                    aThisAccountParams.Add(new SQL2.FieldValue("description", row["description"]));
                    aThisAccountParams.Add(new SQL2.FieldValue("pollIndex", row["pollIndex"]));                    
                    aThisAccountParams.Add(new SQL2.FieldValue("intUsername", row["intUsername"]));
                    aThisAccountParams.Add(new SQL2.FieldValue("intPassword", row["intPassword"]));
                    aThisAccountParams.Add(new SQL2.FieldValue("pcInfo", row["pcInfo"]));
                    aThisAccountParams.Add(new SQL2.FieldValue("CostUnit", row["CostUnit"]));
                    aAccountsParams.Add(aThisAccountParams);
                }
                int savedRows = 0;
                // Accounts are saved before their credentials are copied; neither result is
                // checked.
                SQL2.SaveMultiRow(tableAccounts, aAccountsParams, "GUID", typeof(string), ref savedRows);
                Accounts.DuplicateCredentials(oldAccountGUIDs, newAccountGUIDs);
            }
            return true;
        }
        /// <summary>
        /// Deletes the group row, then its accounts and their credentials, and returns true without
        /// checking either delete.
        /// </summary>
        public static bool RemoveGroup(string groupGUID)
        {
            ////GROUP
            Common.DELETE_FROM_TABLE("Queries.Groups.RemoveGroup()", dbTables.Groups, groupGUID, "GUID");
            ////ACCOUNTS
            Accounts.RemoveAccounts_FromGroup(groupGUID);
            return true;
        }
    }
}
