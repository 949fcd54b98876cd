using System.Collections.Generic;
using LANTAVIA.Libraries.Core;

namespace LANTAVIA.Libraries.ProcessModel
{
	/// <summary>
	/// The user level of each user. An access class is a CBitmask of the user levels it grants.
	/// </summary>
	public class CUserLevelTable
	{
		private Dictionary<string, int> m_UserLevels;

		public CUserLevelTable(IDictionary<string, int> userLevels)
		{
			m_UserLevels = new Dictionary<string, int>(userLevels);
		}

		/// <summary>
		/// True for an unknown user, or when the user's level bit isn't set in the access class.
		/// </summary>
		public bool IsDenied(string strUser, string strAccessClass)
		{
			int nLevel;
			if (strUser == null || !m_UserLevels.TryGetValue(strUser, out nLevel))
				return true;
			return !CBitmask.Parse(strAccessClass).IsSet(nLevel);
		}
	}
}
