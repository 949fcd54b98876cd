namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// Answer of ICloneProvider.IsCloned: not cloned, cloned, or a copy still in progress.
	/// </summary>
	public enum CTriState
	{
		tsFalse = 0,
		tsTrue = 1,
		tsUndefined = 2
	}
}
