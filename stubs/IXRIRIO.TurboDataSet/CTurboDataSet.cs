// Stand-in for the data-set library IXRIRIO.TurboDataSet, which no registry serves: the members
// the plug-in's CUtils calls, handing on to System.Data.DataSet and DataTable.
using System.Data;

namespace IXRIRIO.TurboDataSet
{
    public class CTurboDataSet
    {
        private readonly DataSet m_DataSet = new DataSet();

        /// <summary>Reads tables and rows from an XML file, as DataSet.ReadXml does.</summary>
        public void readXml(string aFileName)
        {
            m_DataSet.ReadXml(aFileName);
        }

        /// <summary>The table of that name, or null where the set has none.</summary>
        public CTurboDataTable getTable(string aTableName)
        {
            DataTable objTable = m_DataSet.Tables[aTableName];
            return objTable == null ? null : new CTurboDataTable(objTable);
        }
    }

    public class CTurboDataTable
    {
        private readonly DataTable m_Table;

        public CTurboDataTable(DataTable aTable)
        {
            m_Table = aTable;
        }

        public int getRowCount()
        {
            return m_Table.Rows.Count;
        }

        /// <summary>Index of the column of that name, -1 where the table has none.</summary>
        public int indexOfColumn(string aColumnName)
        {
            return m_Table.Columns.IndexOf(aColumnName);
        }

        /// <summary>First row whose cell in that column holds the key as text, else -1.</summary>
        public int findRowIndex(int aColumn, string aKey)
        {
            if (aColumn < 0) return -1;
            for (int nRow = 0; nRow < m_Table.Rows.Count; nRow++)
                if (getItem(aColumn, nRow) == aKey) return nRow;
            return -1;
        }

        /// <summary>The cell's text; an empty cell gives "".</summary>
        public string getItem(string aColumnName, int aRow)
        {
            return getItem(m_Table.Columns.IndexOf(aColumnName), aRow);
        }

        private string getItem(int aColumn, int aRow)
        {
            return m_Table.Rows[aRow][aColumn].ToString();
        }
    }
}
