/*
 * Indexes one data type in batches: each pass reads a DataTable, indexes it with DataIndex and
 * reports the writer info through ReturnStatus.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

using DALFactory;
using IDAL;

using LuceneDAL;

using SECaching.ConfigCaching;

namespace IndexManage
{
    class IndexThread
    {
        public void TaskThreadMain(string DataType)
        {
            IIndexData id = IndexFactory.CreateData();
            if (id == null)
                return;
            // Stops on a false status flag, a missing data source, or a null or empty table.
            while (ComponentCaching.IndexServiceStatus == true)
            {
                DataTable dt = id.ReadResult(DataType);
                if (dt == null)
                {
                    return;
                }
                if (dt.Rows.Count == 0)
                {
                    return;
                }
                DataIndex di = new DataIndex();
                Dictionary<string, int> writerInfo = di.Index(dt, DataType);
                id.ReturnStatus(DataType, writerInfo);
                if (ComponentCaching.IndexServiceStatus == false)
                    break;
            }
        }
    }
}
