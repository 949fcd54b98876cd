/*
 * An originator that is also cloneable and holds a settable Link to another originator.
 */
using System;

namespace LANTAVIA.Libraries.Core
{
	public interface IHistoryLinkOriginator : IHistoryOriginator, ICloneable
	{
		IHistoryOriginator Link {
			get;
			set;
		}
	}
}
