using System;
using System.Collections;
using System.Data;
using HelpersBrileVia;
using HelpersAutoprov;
using AutoprovConsts;

public partial class Queries2
{
    public class Params
    {
        /// <summary>
        /// Saves a params row keyed by GUID. Deleted is written only when saveDeleted is true;
        /// otherwise the stored value is kept.
        /// </summary>
        public static bool Save(string paramsGUID, string schemeGUID, int active, ParamsTypes paramsType, string lcid,
            string @params, int messageType, int deleted, bool saveDeleted)
        {
            ArrayList aParams = new ArrayList();
            aParams.Add(new SQL2.FieldValue("GUID", paramsGUID));
            aParams.Add(new SQL2.FieldValue("SchemeGUID", schemeGUID));
            aParams.Add(new SQL2.FieldValue("active", active));
            aParams.Add(new SQL2.FieldValue("paramsType", (int)paramsType));
            aParams.Add(new SQL2.FieldValue("lcid", lcid));
            aParams.Add(new SQL2.FieldValue("params", @params));
            aParams.Add(new SQL2.FieldValue("messageType", messageType));
            if (saveDeleted)
                aParams.Add(new SQL2.FieldValue("Deleted", deleted));
            return SQL2.SaveRow(DB.GetTableName(dbTables.Params), aParams, "GUID", paramsGUID, false);
        }

        /// <summary>
        /// Returns the scheme's params rows of one type that are not deleted. An optional blank
        /// first row, with an empty GUID and empty params, is added ahead of them.
        /// </summary>
        public static DataTable getParams_DT(string schemeGUID, ParamsTypes paramsType, bool addEmptyRow)
        {
            string sql = string.Format("SELECT * FROM {0} WHERE SchemeGUID=@p0 AND paramsType=@p1 AND Deleted=0",
                DB.GetTableName(dbTables.Params));
            DataTable dTable = SqlTable(sql, schemeGUID, (int)paramsType);
            if (addEmptyRow)
            {
                DataRow newRow = dTable.NewRow();
                newRow["GUID"] = "";
                newRow["params"] = "";
                newRow["Deleted"] = 0;
                dTable.Rows.InsertAt(newRow, 0);
            }
            return dTable;
        }

        /// <summary>
        /// The params text of the scheme's row of this type, or "" when it has none.
        /// </summary>
        public static string getParams(string schemeGUID, ParamsTypes paramsType)
        {
            DataTable dTable = getParams_DT(schemeGUID, paramsType, false);
            return dTable.Rows.Count > 0 ? Convert.ToString(dTable.Rows[0]["params"]) : "";
        }

        /// <summary>
        /// The value of one param (for example \CompilerValue\Dir) in the scheme's firmware params,
        /// or "" when it is not set.
        /// </summary>
        public static string getParamValue(string schemeGUID, string paramName, bool isGroupParams)
        {
            string cleanParams = HelpersAutoprov.Params.GetCleanParams(getParams(schemeGUID, ParamsTypes.Firmware), isGroupParams);
            return HelpersAutoprov.Params.GetParamValue(cleanParams, paramName, HelpersAutoprov.Params.paramsListDelimiter.ParamsSeparator);
        }
    }
}
