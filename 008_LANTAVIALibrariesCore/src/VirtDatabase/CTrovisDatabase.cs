using System.Data;

namespace LANTAVIA.Libraries.VirtDatabase
{
	/// <summary>
	/// A database of named tables held in a System.Data data set. Tables are found by name, which
	/// ignores case.
	/// </summary>
	public class CTrovisDatabase
	{
		private DataSet m_DataSet = new DataSet();

		/// <summary>
		/// Stores the table under its name; a second table of the same name throws.
		/// </summary>
		public void AddTable(CDatabaseTable aTable)
		{
			m_DataSet.Tables.Add(aTable.m_Table);
			aTable.m_Database = this;
		}

		/// <summary>
		/// The stored table of this name, or null.
		/// </summary>
		internal DataTable GetTable(string strName)
		{
			return m_DataSet.Tables[strName];
		}

		internal DataTableCollection Tables
		{
			get { return m_DataSet.Tables; }
		}
	}
}
