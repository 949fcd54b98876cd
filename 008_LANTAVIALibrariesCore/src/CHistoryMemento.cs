namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// One saved state of an originator, as matched by IHistorySelectCondition.
	/// </summary>
	public class CHistoryMemento
	{
	}
}
