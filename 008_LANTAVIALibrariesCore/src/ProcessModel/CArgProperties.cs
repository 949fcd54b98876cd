using MIDETRA.DTM.PrivateFunctions;

namespace LANTAVIA.Libraries.ProcessModel
{
	/// <summary>
	/// Flags that the private functions may set on a process item. A CArgProperties made without
	/// flags is null: it holds no value.
	/// </summary>
	public class CArgProperties
	{
		private bool m_IsNull = true;
		private TSeparatorFlags m_SeparatorFlags = 0;

		public CArgProperties()
		{
		}

		public CArgProperties(TSeparatorFlags separatorFlags)
		{
			m_SeparatorFlags = separatorFlags;
			m_IsNull = false;
		}

		public bool IsNull
		{
			get { return m_IsNull; }
		}

		public TSeparatorFlags SeparatorFlags
		{
			get { return m_SeparatorFlags; }
		}
	}
}
