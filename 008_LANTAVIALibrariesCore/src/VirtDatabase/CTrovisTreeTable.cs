namespace LANTAVIA.Libraries.VirtDatabase
{
	/// <summary>
	/// A table whose rows link rows of other tables into a tree (ID, parent ID, item ID and the
	/// item's table).
	/// </summary>
	public class CTrovisTreeTable : CTrovisTable
	{
		/// <summary>
		/// Binds the tree to the database without opening a stored table, so that GetUniqueID
		/// gives an ID that no table of that database uses yet.
		/// </summary>
		public bool Open(CTrovisDatabase aDatabase)
		{
			m_Database = aDatabase;
			return aDatabase != null;
		}
	}
}
