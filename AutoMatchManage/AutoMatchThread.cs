/*
 * For one parsing type, collects the fields that name a match catalogue and then reads rows in
 * batches. In each row, every such field's value is replaced by its catalogue hit, the Status is
 * set, and the batch is written back. The result field holds the BLL.Result shared by the read
 * loop and MatchCatalog, so TaskThreadMain must set it before MatchCatalog runs. If no field names
 * a catalogue, nothing is read.
 */
using System;
using System.Data;
using Components;

namespace AutoMatchManage
{
    class AutoMatchThread
    {
        BLL.Result result;

        public void TaskThreadMain(string ParsingType)
        {
            System.Collections.Generic.Dictionary<string, string> dicMatchColumns = GetMatchColumns(ParsingType);
            if (dicMatchColumns.Count == 0)
            {
                return;
            }
            // Created only after at least one match column exists; MatchCatalog writes through
            // this same instance.
            result = new BLL.Result();
            // Loops until ReadMatch returns null or no rows. Each batch is written back before the next read.
            while (true)
            {
                DataTable table = result.ReadMatch(ParsingType, dicMatchColumns);
                if (table == null || table.Rows.Count == 0)//match done
                {                    
                    return;
                }
                MatchCatalog(ParsingType, table, dicMatchColumns);
            }
        }

        void MatchCatalog(string ParsingType,DataTable table,System.Collections.Generic.Dictionary<string, string> matchColumns)
        {
            LuceneMatch lm = new LuceneMatch();
            string strReturn;
            bool isMatch;
            foreach (DataRow row in table.Rows)
            {
                isMatch = true;
                foreach (DataColumn col in table.Columns)
                {
                    // Every column except guid and status (compared case-insensitively) is looked
                    // up in matchColumns by name, so each must be a key there, or the indexer
                    // throws KeyNotFoundException.
                    if (col.ColumnName.ToLower() != "guid" && col.ColumnName.ToLower() != "status")
                    {
                        // A hit comes back as "ID=Name" and overwrites the cell; for example
                        // "steel pipe" matched to entry 12 named Pipes becomes "12=Pipes". A null
                        // or empty return leaves the original text in place and counts as a miss.
                        strReturn = lm.Match(matchColumns[col.ColumnName], row[col.ColumnName].ToString());
                        if (!string.IsNullOrEmpty(strReturn))
                        {
                            row[col.ColumnName] = strReturn;
                        }
                        else
                        {
                            isMatch = false;
                        }
                    }
                }
                // A row goes back to Default (to be indexed) only if every matched column got a result. A single miss makes
                // it MatchFail.
                if (isMatch)
                {
                    row["Status"] = Entity.EnumOption.ResultStatusOption.Default;
                }
                else
                {
                    row["Status"] = Entity.EnumOption.ResultStatusOption.MatchFail;
                }
            }
            // The whole batch, failed rows included, is written in one call after every row has
            // been processed.
            result.WriteMatch(ParsingType,table);
        }

        System.Collections.Generic.Dictionary<string, string> GetMatchColumns(string ParsingType)
        {
            System.Collections.Generic.Dictionary<string, string> matchColumns = new System.Collections.Generic.Dictionary<string, string>();
            Entity.Config.ParsingTypeBase parsingType = SECaching.ConfigCaching.SearchConfigCaching.ParsingType(ParsingType);
            foreach (Entity.Config.FieldBase field in parsingType.Fields)
            {
                // A field whose catalogue is "无" is skipped, the same as one with no catalogue.
                if (!string.IsNullOrEmpty(field.MatchCatalog) && field.MatchCatalog != "无")
                {
                    // Add throws if two fields share a name.
                    matchColumns.Add(field.Name, field.MatchCatalog);
                }
            }
            return matchColumns;
        }
    }
}
