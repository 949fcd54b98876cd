using System;
using LANTAVIA.Libraries.Core;

namespace LANTAVIA.Libraries.ProcessModel
{
	/// <summary>
	/// A value of the process model: a CVariantValue, with its own shared empty value that
	/// lookups return, and compare by reference, for "not found".
	/// </summary>
	[Serializable]
	public class CProcessValue : CVariantValue
	{
		public static new readonly CProcessValue Empty = new CProcessValue((object)null);

		public CProcessValue(object objValue) : base(objValue)
		{
		}
	}
}
