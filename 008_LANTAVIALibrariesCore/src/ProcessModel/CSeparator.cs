using LANTAVIA.Libraries.VirtDatabase;

namespace LANTAVIA.Libraries.ProcessModel
{
	/// <summary>
	/// A separator (a heading between parameters) read from one row of its type's table: the
	/// table's name is its type key and the row's columns are its tokens, among them "Name" and
	/// "Label".
	/// </summary>
	public class CSeparator
	{
		private CTrovisTable m_Table;
		private int m_nRow;
		private string m_TypeKey;
		private CArgProperties m_ArgProperties = new CArgProperties();

		public CSeparator(CTrovisDatabase aDatabase, string strTypeKey, int nRow)
		{
			m_Table = new CTrovisTable();
			m_Table.TryOpen(aDatabase, strTypeKey);
			m_TypeKey = strTypeKey;
			m_nRow = nRow;
		}

		public string Name
		{
			get { return m_Table.GetItemString(m_nRow, "Name"); }
		}

		public string Label
		{
			get { return m_Table.GetItemString(m_nRow, "Label"); }
		}

		public CArgProperties ArgProperties
		{
			get { return m_ArgProperties; }
			set { m_ArgProperties = value; }
		}

		/// <summary>
		/// The token's text under the separator's own type key; another key, an unknown token or
		/// an empty item give CProcessValue.Empty.
		/// </summary>
		public CProcessValue GetValueFromTypeKey(string strToken, string strTypeKey)
		{
			if (string.Compare(strTypeKey, m_TypeKey, true) != 0)
				return CProcessValue.Empty;
			string strValue = m_Table.GetItemString(m_nRow, strToken);
			if (strValue == string.Empty)
				return CProcessValue.Empty;
			return new CProcessValue(strValue);
		}
	}
}
