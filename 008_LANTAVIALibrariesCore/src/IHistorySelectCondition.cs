/*
 * A predicate contract that decides whether a given CHistoryMemento matches, returning bool.
 */
namespace LANTAVIA.Libraries.Core
{
	public interface IHistorySelectCondition
	{
		bool Match(CHistoryMemento memento);
	}
}
