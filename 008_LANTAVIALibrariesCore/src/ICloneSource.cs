/*
 * Declares how an object clones itself through a provider and resumes cloning from a re-entry
 * point, reporting success as bool.
 */
namespace LANTAVIA.Libraries.Core
{
	public interface ICloneSource
	{
		ICloneSource SelfClone(ICloneProvider provider);
		bool Resume(ICloneReEntryPoint reEntryPoint, ICloneSource original, ICloneProvider provider);
	}
}
