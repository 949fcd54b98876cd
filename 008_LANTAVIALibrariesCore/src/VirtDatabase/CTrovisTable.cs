using System;
using System.Data;
using System.Globalization;

namespace LANTAVIA.Libraries.VirtDatabase
{
	/// <summary>
	/// A table of text items addressed by row and column name. It is either opened from a
	/// database by name or created with New and stored through CTrovisDatabase.AddTable.
	/// </summary>
	public class CTrovisTable : CDatabaseTable
	{
		private const string ID = "ID";

		/// <summary>
		/// Creates an empty table that isn't stored yet. Returns false for a column name given twice.
		/// </summary>
		public bool New(string strName, string[] strColumns)
		{
			DataTable table = new DataTable(strName);
			try
			{
				foreach (string strColumn in strColumns)
					table.Columns.Add(strColumn, typeof(string));
			}
			catch (DuplicateNameException)
			{
				return false;
			}
			m_Table = table;
			return true;
		}

		/// <summary>
		/// Opens the stored table of this name. Returns false when the database has no such table.
		/// </summary>
		public bool TryOpen(CTrovisDatabase aDatabase, string strName)
		{
			if (aDatabase == null)
				return false;
			DataTable table = aDatabase.GetTable(strName);
			if (table == null)
				return false;
			m_Table = table;
			m_Database = aDatabase;
			return true;
		}

		/// <summary>
		/// Appends one row; its items follow the order of the columns.
		/// </summary>
		public void AddRow(string[] strItems)
		{
			m_Table.Rows.Add(strItems);
		}

		public int RowCount
		{
			get { return m_Table == null ? 0 : m_Table.Rows.Count; }
		}

		/// <summary>
		/// The item's text; an empty item, a row out of range or an unknown column give "".
		/// </summary>
		public string GetItemString(int nRow, string strColumn)
		{
			if (m_Table == null || nRow < 0 || nRow >= m_Table.Rows.Count || !m_Table.Columns.Contains(strColumn))
				return string.Empty;
			return m_Table.Rows[nRow][strColumn].ToString();
		}

		/// <summary>
		/// One more than the greatest numeric "ID" item of every table in the table's database, so
		/// "1" for a database without IDs. Non-numeric IDs are passed over.
		/// </summary>
		public static string GetUniqueID(CTrovisTable aTable)
		{
			long nMax = 0;
			if (aTable.m_Database != null)
			{
				foreach (DataTable table in aTable.m_Database.Tables)
					nMax = Math.Max(nMax, MaxID(table));
			}
			return (nMax + 1).ToString(CultureInfo.InvariantCulture);
		}

		private static long MaxID(DataTable table)
		{
			long nMax = 0;
			if (!table.Columns.Contains(ID))
				return nMax;
			foreach (DataRow row in table.Rows)
			{
				long nID;
				if (long.TryParse(row[ID].ToString(), NumberStyles.Integer, CultureInfo.InvariantCulture, out nID))
					nMax = Math.Max(nMax, nID);
			}
			return nMax;
		}
	}
}
