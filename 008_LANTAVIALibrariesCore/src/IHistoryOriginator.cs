/*
 * A cloneable originator contract with an emptiness flag and an equality test against another
 * originator.
 */
using System;

namespace LANTAVIA.Libraries.Core
{
	public interface IHistoryOriginator : ICloneable
	{
		bool IsEmpty {
			get;
		}

		bool IsEqual(IHistoryOriginator originator);
	}
}
