/*
 * Returns the first table of the DataSet produced by ReadDataSet as the product DataTable.
 */
using System.Data;

namespace QuickStore
{
    public class TestStoreDbDataSet
    {
        public DataTable GetProducts()
        {
            return ReadDataSet().Tables[0];
        }

        internal static DataSet ReadDataSet()
        {
            DataSet dataSet = new DataSet();
            return dataSet;
        }
    }
}
