namespace MIDETRA.DTM.PrivateFunctions
{
	/// <summary>
	/// Flags of a separator that a private function may change. It stands here and not with the
	/// other MIDETRA.DTM.PrivateFunctions types in part 005, because the process model's
	/// CArgProperties carries it and this library references no part.
	/// </summary>
	[System.Flags]
	public enum TSeparatorFlags
	{
		sf_None = 0
	}
}
