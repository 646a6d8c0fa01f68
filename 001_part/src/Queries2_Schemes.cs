/*
 * Handles schemes, the level above groups and accounts: saving, listing for the grid, copying,
 * removal, and a few single-field reads and a toggle. It also holds the shared EscapeSqlValue used
 * by the quoted filters in all three Queries2 classes. getSchemes runs a parameterized SELECT,
 * adds grid-only columns and fills them, then adds lookup tables for brands, poll timers, polls,
 * fetch sequences, and setup templates found on disk by GetSetupTemplates. duplicateScheme copies
 * the scheme row, its files and params, and on request its groups and then their accounts with
 * credentials, mapping old GUIDs to new ones through parallel lists. RemoveScheme deletes the
 * scheme and its files, groups, accounts with credentials, and params.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data;
using System.IO;
using System.Text;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;
using Structures;

public partial class Queries2
{
    /// <summary>
    /// Doubles each single quote so the value can sit inside a quoted SQL literal: it's becomes
    /// it''s. Null is returned as null.
    /// </summary>
    private static string EscapeSqlValue(string value)
    {
        return value == null ? null : value.Replace("'", "''");
    }

    public partial class Schemes
    {
        /// <summary>
        /// Public; ToggleIsBrand reads it through the full name Queries2.Schemes.dbTable.
        /// </summary>
        public static string dbTable = DB.GetTableName(dbTables.Schemes);

        /// <summary>
        /// The grid's columns that are not in the table: links, buttons and the compiled version
        /// are filled in by the page, the bool* ones are copies of the int flags.
        /// </summary>
        static string[] gridTextColumns = { "ShowParams", "ShowParamsEditor", "ShowAccounts", "ShowContacts", "ShowLogs",
            "ShowBrandFiles", "ShowSetup", "ShowStats", "Force", "CompiledVersion",
            "COMMAND_CopyGUID", "COMMAND_SendMessage", "COMMAND_Echo", "COMMAND_Duplicate" };
        /// <summary>
        /// Each name is "bool" plus a column of the table; getSchemes strips the first four
        /// characters to find the source, so boolACSActive reads ACSActive. A name whose remainder
        /// is not a column makes the DataRow indexer throw in that loop.
        /// </summary>
        static string[] gridBoolColumns = { "boolActive", "boolDisablePoll", "boolPriorPoll", "boolACSActive",
            "boolForceDisplayName", "boolForceUsername", "boolForceAuthUsername", "boolForcePassword" };

        /// <summary>
        /// Saves a scheme row keyed by GUID. Deleted is written only when saveDeleted is true;
        /// otherwise the stored value is left as it is.
        /// </summary>
        public static bool Save(string schemeGUID, string description, int active, int isBrand, string phoneId,
            int disablePoll, int pollTimer, int priorPoll, Polls pollIndex, int brandId, string setupTemplate,
            int ACSActive, string ACSServer, int maxLicences, DateTime validUntil, int forceDisplayName,
            int forceUsername, int forceAuthUsername, int forcePassword, fetchUrlSequence fetchUrlSequence,
            int deleted, bool saveDeleted)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("GUID", schemeGUID));
            aParams.Add(new SQL2.FieldValue("Description", description));
            aParams.Add(new SQL2.FieldValue("active", active));
            aParams.Add(new SQL2.FieldValue("isBrand", isBrand));
            // fetchUrlSequence and pollIndex are stored as the int values of their enums,
            // validUntil as a DateTime.
            aParams.Add(new SQL2.FieldValue("fetchUrlSequence", (int)fetchUrlSequence));
            aParams.Add(new SQL2.FieldValue("phoneId", phoneId));
            aParams.Add(new SQL2.FieldValue("disablePoll", disablePoll));
            aParams.Add(new SQL2.FieldValue("priorPoll", priorPoll));
            aParams.Add(new SQL2.FieldValue("pollTimer", pollTimer));
            aParams.Add(new SQL2.FieldValue("pollIndex", (int)pollIndex));
            aParams.Add(new SQL2.FieldValue("brandId", brandId));
            aParams.Add(new SQL2.FieldValue("setupTemplate", setupTemplate));
            aParams.Add(new SQL2.FieldValue("ACSActive", ACSActive));
            aParams.Add(new SQL2.FieldValue("ACSServer", ACSServer));
            aParams.Add(new SQL2.FieldValue("maxLicences", maxLicences));
            aParams.Add(new SQL2.FieldValue("validUntil", validUntil));
            aParams.Add(new SQL2.FieldValue("forceDisplayName", forceDisplayName));
            aParams.Add(new SQL2.FieldValue("forceUsername", forceUsername));
            aParams.Add(new SQL2.FieldValue("forceAuthUsername", forceAuthUsername));
            aParams.Add(new SQL2.FieldValue("forcePassword", forcePassword));
            if (saveDeleted)
            {
                aParams.Add(new SQL2.FieldValue("Deleted", deleted));
            }
            return SQL2.SaveRow(dbTable, aParams, "GUID", schemeGUID, false);
        }

        /// <summary>
        /// Returns the DataSet the schemes grid binds: Schemes (brand or phone schemes, by
        /// description), and the Brands, PollTimer, Polls, FetchUrlSequences value/name lists and
        /// the SetupTemplates. An agent who may not view all sees only agentSchemes; otherwise a
        /// chosen agentGUID limits the list to that agent's schemes. When deletedSchemes is true
        /// the list keeps only schemes that are not deleted.
        /// </summary>
        public static DataSet getSchemes(bool viewAll, ArrayList agentSchemes, string agentGUID, bool brands,
            bool deletedSchemes, string alphaIndex, int pollTimer, List<XLicense.LicBrand> licenceBrands, string setupsPath)
        {
            ArrayList values = new ArrayList();
            StringBuilder sbFilter = new StringBuilder();
            // The brands flag picks brand schemes (isBrand 1) or phone schemes (isBrand 0); the
            // value goes in as a parameter gathered in values.
            sbFilter.AppendFormat("SELECT * FROM {0} WHERE isBrand={1}", dbTable, SqlParam(values, brands ? 1 : 0));
            if (deletedSchemes)
                sbFilter.Append(" AND Deleted=0");
            sbFilter.Append(AlphaIndexFilter("Description", alphaIndex, values));
            // Without viewAll, agentGUID is ignored and only the GUIDs in agentSchemes are kept.
            if (!viewAll)
                sbFilter.AppendFormat(" AND GUID IN ({0})", InList(agentSchemes, values));
            else if (!string.IsNullOrEmpty(agentGUID))
            {
                // The agent's Schemes column holds GUIDs separated by ";", which are split into a
                // list and turned into an IN list. ExecuteScalar returns null when no agent row
                // matches, and Convert.ToString turns that into an empty string.
                string schemes = Convert.ToString(RunSql(command => command.ExecuteScalar(),
                    string.Format("SELECT Schemes FROM {0} WHERE GUID=@p0", DB.GetTableName(dbTables.ninja_agents)), agentGUID));
                sbFilter.AppendFormat(" AND GUID IN ({0})", InList(HelpersBrileVia.Common.StringToArrayList(schemes, ";", typeof(string)), values));
            }
            sbFilter.Append(" ORDER BY Description ASC");
            DataTable dSchemes = SqlTable(sbFilter.ToString(), values.ToArray());
            // Grid-only columns are added after the query, so they exist in the table but are
            // never read from the database.
            foreach (string column in gridTextColumns)
                dSchemes.Columns.Add(new DataColumn(column, typeof(string)));
            foreach (string column in gridBoolColumns)
                dSchemes.Columns.Add(new DataColumn(column, typeof(bool)));
            dSchemes.Columns.Add(new DataColumn("hasAlternativeSetupTemplate", typeof(bool)));
            foreach (DataRow row in dSchemes.Rows)
            {
                // Text columns start as empty strings for the page to fill in.
                foreach (string column in gridTextColumns)
                    row[column] = "";
                // boolActive is read from active and so on; Convert.ToBoolean maps any non-zero
                // value to true.
                foreach (string column in gridBoolColumns)
                    row[column] = Convert.ToBoolean(row[column.Substring(4)]);
                // A scheme's own setup in the setups folder replaces the brand's template.
                row["hasAlternativeSetupTemplate"] = File.Exists(Path.Combine(setupsPath, Convert.ToString(row["GUID"]) + ".exe"));
            }
            // Only enabled licence brands are listed, as BrandID and BrandName pairs under the
            // value and name columns.
            DataTable dBrands = new DataTable("Brands");
            dBrands.Columns.Add("value", typeof(int));
            dBrands.Columns.Add("name", typeof(string));
            foreach (XLicense.LicBrand brand in licenceBrands)
                if (brand.Enabled)
                    dBrands.Rows.Add(brand.BrandID, brand.BrandName);
            // With no licensed brand the list offers "no brand" (0): the grid's editor reads a brand from it.
            if (dBrands.Rows.Count == 0)
                dBrands.Rows.Add(0, "");
            // The poll timer list offers the licence's timer and its multiples; 0 (no timer of its
            // own) shows empty and the page writes the licence's timer there.
            DataTable dPollTimer = new DataTable("PollTimer");
            dPollTimer.Columns.Add("value", typeof(int));
            dPollTimer.Columns.Add("name", typeof(string));
            dPollTimer.Rows.Add(0, "");
            // The loop runs only for a positive pollTimer and adds its first twelve multiples,
            // each named with a trailing double quote. With pollTimer 30 the rows are 30 named
            // 30", then 60 named 60", up to 360 named 360". With pollTimer 0 or less, only the
            // empty 0 row exists.
            for (int i = 1; pollTimer > 0 && i <= 12; i++)
                dPollTimer.Rows.Add(pollTimer * i, string.Format("{0}\"", pollTimer * i));
            DataTable dSetupTemplates = new DataTable("SetupTemplates");
            dSetupTemplates.Columns.Add("BrandID", typeof(int));
            dSetupTemplates.Columns.Add("BrandName", typeof(string));
            dSetupTemplates.Columns.Add("Version", typeof(string));
            dSetupTemplates.Columns.Add("Build", typeof(string));
            // Templates arrive in GetSetupTemplates' order, highest IntSoftwareVersion first.
            foreach (SetupTemplate template in GetSetupTemplates(licenceBrands))
                dSetupTemplates.Rows.Add(template.BrandID, template.BrandName, template.Version, template.Build);
            DataSet dSet = new DataSet();
            dSchemes.TableName = "Schemes";
            dSet.Tables.Add(dSchemes);
            dSet.Tables.Add(dBrands);
            dSet.Tables.Add(dPollTimer);
            dSet.Tables.Add(EnumTable(typeof(Polls), "Polls"));
            dSet.Tables.Add(EnumTable(typeof(fetchUrlSequence), "FetchUrlSequences"));
            dSet.Tables.Add(dSetupTemplates);
            return dSet;
        }

        /// <summary>
        /// Copies a scheme and, as asked, its groups and their accounts. newSchemeGUID is set only
        /// when the source row exists; the result is true in every case, and the save results are
        /// not checked.
        /// </summary>
        public static bool duplicateScheme(string schemeGUID, ref string newSchemeGUID, 
            bool duplicateGroups, bool duplicateAccounts)
        {
            System.Data.DataRow drow = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(dbTables.Schemes), schemeGUID, "GUID", "");
            if (drow != null)
            {
                // The copy gets a new GUID and a new phoneId, so it does not share the source's
                // phone id. All other settings, deleted included, are copied, and " [DUPL]" is
                // appended to the description.
                newSchemeGUID = HelpersBrileVia.Common.NewGUID(32);
                string newPhoneId = HelpersBrileVia.Common.NewGUID(32);
                string description = string.Format("{0} [DUPL]", drow["description"]);
                Save(newSchemeGUID, description, Convert.ToInt32(drow["active"]), Convert.ToInt32(drow["isBrand"]), newPhoneId, Convert.ToInt32(drow["disablePoll"]),
                    Convert.ToInt32(drow["pollTimer"]), Convert.ToInt32(drow["priorPoll"]), (Polls)Convert.ToInt32(drow["pollIndex"]), Convert.ToInt32(drow["brandId"]),
                    Convert.ToString(drow["setupTemplate"]), Convert.ToInt32(drow["ACSActive"]), Convert.ToString(drow["ACSServer"]), Convert.ToInt32(drow["maxLicences"]),
                    Convert.ToDateTime(drow["validUntil"]), Convert.ToInt32(drow["forceDisplayName"]), Convert.ToInt32(drow["forceUsername"]),
                    Convert.ToInt32(drow["forceAuthUsername"]), Convert.ToInt32(drow["forcePassword"]), (fetchUrlSequence)Convert.ToInt32(drow["fetchUrlSequence"]),
                    Convert.ToInt32(drow["deleted"]), true);
                ////FILES
                DataTable dtFiles = Queries2.Files.GetFiles(schemeGUID, true);
                // Each file of the source is added again under the new scheme with its name, size
                // and bytes, and CreatedDate set to the current time; no file GUID is given.
                ArrayList aFilesParams = new ArrayList();
                foreach (DataRow rowFile in dtFiles.Rows)
                {
                    ArrayList aFileParams = new ArrayList();
                    aFileParams.Add(new SQL2.FieldValue("SchemeGUID", newSchemeGUID));
                    aFileParams.Add(new SQL2.FieldValue("FileName", rowFile["FileName"]));
                    aFileParams.Add(new SQL2.FieldValue("FileSize", rowFile["FileSize"]));
                    aFileParams.Add(new SQL2.FieldValue("FileBytes", rowFile["FileBytes"]));
                    aFileParams.Add(new SQL2.FieldValue("CreatedDate", DateAndTime.Now));
                    aFilesParams.Add(aFileParams);
                }
                string tableFiles = DB.GetTableName(dbTables.Files);
                int savedRows = 0;
                SQL2.SaveMultiRow(tableFiles, aFilesParams, "GUID", typeof(string), ref savedRows);               
                ////PARAMS
                DataTable dtParams = Params.getParams_DT(schemeGUID, ParamsTypes.Scheme, false);
                // Scheme params and settings params are merged into one table, and each row is
                // saved for the new scheme with its active flag, type, lcid, params and message
                // type.
                dtParams.Merge(Params.getParams_DT(schemeGUID, ParamsTypes.Settings, false));
                ArrayList aParams = new ArrayList();
                foreach (DataRow row in dtParams.Rows)
                {
                    ArrayList aParamRow = new ArrayList();
                    aParamRow.Add(new SQL2.FieldValue("SchemeGUID", newSchemeGUID));                   
                    aParamRow.Add(new SQL2.FieldValue("active", row["active"]));                   
                    aParamRow.Add(new SQL2.FieldValue("paramsType", row["paramsType"]));                   
                    aParamRow.Add(new SQL2.FieldValue("lcid", row["lcid"]));
                    aParamRow.Add(new SQL2.FieldValue("params", row["params"]));
                    aParamRow.Add(new SQL2.FieldValue("messageType", row["messageType"]));
                    aParams.Add(aParamRow);
                }
                string tableParams = DB.GetTableName(dbTables.Params);
                savedRows = 0;
                SQL2.SaveMultiRow(tableParams, aParams, "GUID", typeof(string), ref savedRows);
                if (duplicateGroups)
                {
                    string tableGroups = DB.GetTableName(dbTables.Groups);
                    string tableAccounts = DB.GetTableName(dbTables.Accounts);
                    // The same SchemeGUID and Deleted=0 filter is used for the groups here and for
                    // the accounts below, so neither deleted groups nor deleted accounts are
                    // copied.
                    string filterGroups = string.Format("SchemeGUID='{0}' AND Deleted=0", EscapeSqlValue(schemeGUID));
                    ArrayList oldGroupGUIDs = new ArrayList();
                    ArrayList newGroupGUIDs = new ArrayList();
                    ////GROUPS
                    ArrayList aGroupParams = new ArrayList();
                    foreach (DataRow row in SQL2.SELECT_FROM_TABLE(tableGroups, filterGroups, SQL2.dbTypes.sqlServer).Rows)
                    {
                        string newGroupGUID = HelpersBrileVia.Common.NewGUID(32);
                        // oldGroupGUIDs and newGroupGUIDs are filled in step, so the account loop
                        // finds a group's new GUID at the index of its old one.
                        oldGroupGUIDs.Add(row["GUID"]);
                        newGroupGUIDs.Add(newGroupGUID);
                        ArrayList aThisGroupParams = new ArrayList();
                        aThisGroupParams.Add(new SQL2.FieldValue("GUID", newGroupGUID));
                        aThisGroupParams.Add(new SQL2.FieldValue("SchemeGUID", newSchemeGUID));
                        aThisGroupParams.Add(new SQL2.FieldValue("active", row["active"]));
                        aThisGroupParams.Add(new SQL2.FieldValue("description", row["description"]));
                        aThisGroupParams.Add(new SQL2.FieldValue("priorPoll", row["priorPoll"]));
                        aThisGroupParams.Add(new SQL2.FieldValue("pollIndex", row["pollIndex"]));
                        // Read from the column Params and written as params; column lookup by name
                        // on a DataRow falls back to a case-insensitive match.
                        aThisGroupParams.Add(new SQL2.FieldValue("params", row["Params"]));
                        aGroupParams.Add(aThisGroupParams);
                    }
                    savedRows = 0;
                    SQL2.SaveMultiRow(tableGroups, aGroupParams, "GUID", typeof(string), ref savedRows);
                    // Accounts are copied only together with groups, since every copied account
                    // needs the new GUID of its copied group.
                    if (duplicateAccounts)
                    {
                        ////ACCOUNTS
                        ArrayList oldAccountGUIDs = new ArrayList();
                        ArrayList newAccountGUIDs = new ArrayList();
                        ArrayList aAccountsParams = new ArrayList();
                        // An account whose GroupGUID is not among the copied groups (its group is
                        // deleted or absent) is not copied.
                        foreach (DataRow row in SQL2.SELECT_FROM_TABLE(tableAccounts, filterGroups, SQL2.dbTypes.sqlServer).Rows)
                        {
                            // With old groups [G1, G2] and new groups [N1, N2], an account in G2
                            // gets N2.
                            int groupIndex = oldGroupGUIDs.IndexOf(row["GroupGUID"]);
                            if (groupIndex < 0) continue;
                            string newGroupGUID = Convert.ToString(newGroupGUIDs[groupIndex]);
                            string newAccountGUID = HelpersBrileVia.Common.NewGUID(32);
                            // These lists pair each old account with its copy for
                            // DuplicateCredentials, which matches them by index.
                            oldAccountGUIDs.Add(row["GUID"]);
                            newAccountGUIDs.Add(newAccountGUID);
                            ArrayList aThisAccountParams = new ArrayList();
                            aThisAccountParams.Add(new SQL2.FieldValue("GUID", newAccountGUID));
                            aThisAccountParams.Add(new SQL2.FieldValue("SchemeGUID", newSchemeGUID));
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
                        savedRows = 0;
                        // Accounts are saved before their credentials are copied from the old
                        // account GUIDs.
                        SQL2.SaveMultiRow(tableAccounts, aAccountsParams, "GUID", typeof(string), ref savedRows);
                        Accounts.DuplicateCredentials(oldAccountGUIDs, newAccountGUIDs);
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Deletes the scheme row by GUID, then by SchemeGUID its files, groups, accounts with
        /// their credentials, and params; returns true without checking any delete.
        /// </summary>
        public static bool RemoveScheme(string schemeGUID)
        {
            ////SCHEME
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.Schemes, schemeGUID, "GUID");
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.Files, schemeGUID, "SchemeGUID");
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.Groups, schemeGUID, "SchemeGUID");
            // Accounts are removed by SchemeGUID, not through their groups, so deleting the groups
            // first still leaves them reachable; their credentials are found through the accounts
            // and are removed before them.
            Accounts.RemoveAccounts_FromScheme(schemeGUID);
            Common.DELETE_FROM_TABLE("Queries.Schemes.RemoveScheme()", dbTables.Params, schemeGUID, "SchemeGUID");
            return true;
        }
        public static int GetPollTimer(string schemeGUID)
        {
            // Reads the PollTimer of one scheme; the GUID sits in a quoted filter after
            // EscapeSqlValue.
            return Convert.ToInt32(SQL2.SELECT_SCALAR_FROM_TABLE(dbTable, "PollTimer", string.Format("GUID='{0}'", EscapeSqlValue(schemeGUID)), typeof(int)));
        }
        /// <summary>
        /// Returns the largest pollTimer among active, non-deleted phone schemes (isBrand 0) whose
        /// ValidUntil equals the fixed date used below or is today or later.
        /// </summary>
        public static int GetMaxPollTimer()
        {
            SQL2.dbTypes dbType = SQL2.GetDbType();
            StringBuilder sbFilter = new StringBuilder();
            sbFilter.AppendFormat("SELECT MAX(pollTimer) FROM {0}", dbTable);
            sbFilter.Append(" WHERE Deleted=0 ");
            sbFilter.Append(" AND active=1 ");
            sbFilter.Append(" AND isBrand=0");
            sbFilter.Append(" AND ");
            // Date literals differ by database: SQL Server takes quoted strings, Access takes
            // values between # signs, and SQLite takes the value from SQLiteDate without quotes.
            if (dbType == SQL2.dbTypes.sqlServer)
                ////SQL SERVER
                sbFilter.AppendFormat(" (ValidUntil='{0}' OR ValidUntil>='{1}')",
                    HelpersBrileVia.Common.MySqlDate(new DateTime(1899, 12, 31), false), HelpersBrileVia.Common.MySqlDate(DateAndTime.Today, false));
            else if (dbType == SQL2.dbTypes.ole)
                ////MS ACCESS
                sbFilter.AppendFormat(" (ValidUntil=#{0}# OR ValidUntil>=#{1}#)",
                    HelpersBrileVia.Common.OleDbDate(new DateTime(1899, 12, 31), false), HelpersBrileVia.Common.OleDbDate(DateAndTime.Today, false));
            else if (dbType == SQL2.dbTypes.sqlite)
                ////SQLITE
                sbFilter.AppendFormat(" (ValidUntil={0} OR ValidUntil>={1})",
                    HelpersBrileVia.Common.SQLiteDate(new DateTime(1899, 12, 31)), HelpersBrileVia.Common.SQLiteDate(DateAndTime.Today));
            return Convert.ToInt32(SQL2.SELECT_SCALAR_FROM_TABLE(sbFilter.ToString(), typeof(int)));
        }
        /// <summary>
        /// Reads IsBrand and writes the opposite: 1 becomes 0, and any other value, 0 included,
        /// becomes 1. Only the isBrand field is in the save list.
        /// </summary>
        public static bool ToggleIsBrand(string schemeGUID)
        {
            int value = Convert.ToInt32(SQL2.SELECT_SCALAR_FROM_TABLE(dbTable, "IsBrand", string.Format("GUID='{0}'", EscapeSqlValue(schemeGUID)), typeof(int)));
            value = value == 1 ? 0 : 1;
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("isBrand", value));
            return SQL2.SaveRow(Queries2.Schemes.dbTable, aParams, "GUID", schemeGUID, false);
        }
        /// <summary>
        /// Lists the .exe files in a fixed templates folder, created if absent, whose names contain
        /// the name of an enabled licence brand, compared case-insensitively.
        /// </summary>
        public static List<SetupTemplate> GetSetupTemplates(List<XLicense.LicBrand> licenseBrands)
        {
            List<SetupTemplate> returnList = new List<SetupTemplate>();
            string templateFolder = "C:\\NinjaAutoprovAppData\\Templates\\";
            DirectoryInfo dirInfo = new DirectoryInfo(templateFolder);
            if (!System.IO.Directory.Exists(dirInfo.FullName)) System.IO.Directory.CreateDirectory(dirInfo.FullName);
            foreach (XLicense.LicBrand brand in licenseBrands)
            {
                if (brand.Enabled)
                {
                    // The folder is listed again for each enabled brand, so a file whose name
                    // contains two brand names is listed once per brand.
                    foreach (System.IO.FileInfo fInfo in dirInfo.GetFiles())
                    {
                        if (fInfo.Name.ToLower().IndexOf(brand.BrandName.ToLower()) > -1 && fInfo.Extension.ToLower() == ".exe")
                        {
                            // Version comes from the file's ProductVersion and Build from its
                            // FileVersion.
                            System.Diagnostics.FileVersionInfo fVersInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(fInfo.FullName);
                            returnList.Add(new SetupTemplate()
                            {
                                BrandID = brand.BrandID,
                                BrandName = brand.BrandName,
                                Version = fVersInfo.ProductVersion,
                                Build = fVersInfo.FileVersion,
                                FilePath = fInfo.FullName                                
                            });
                        }
                    }
                }               
            }
            ////Parse settings
            foreach (SetupTemplate template in returnList)
            {
                // SetValues runs on every template before the sort, which compares
                // IntSoftwareVersion.
                template.SetValues();
            }
            // Descending order: a higher IntSoftwareVersion returns -1 and comes first. List.Sort
            // is not stable, so templates with equal versions can come in any order.
            returnList.Sort(delegate(SetupTemplate x, SetupTemplate y)
            {
                if (x.IntSoftwareVersion > y.IntSoftwareVersion) return -1;
                return x.IntSoftwareVersion < y.IntSoftwareVersion ? 1 : 0;
            });
            return returnList;
        }
    }
}
