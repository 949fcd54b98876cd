/*
 * A history state contract whose only member compares it with another state for equality.
 */
namespace LANTAVIA.Libraries.Core
{
	public interface IHistoryState
	{
		bool IsEqual(IHistoryState state);
	}
}
