using System.Data;

namespace LANTAVIA.Libraries.VirtDatabase
{
	/// <summary>
	/// A table as the database keeps it: a named System.Data table of text columns, and the
	/// database it is stored in or opened from.
	/// </summary>
	public class CDatabaseTable
	{
		internal DataTable m_Table = null;
		internal CTrovisDatabase m_Database = null;
	}
}
