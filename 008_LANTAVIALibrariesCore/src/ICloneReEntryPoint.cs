namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// Marks where an interrupted copy resumes; handed back to ICloneSource.Resume.
	/// </summary>
	public interface ICloneReEntryPoint
	{
	}
}
