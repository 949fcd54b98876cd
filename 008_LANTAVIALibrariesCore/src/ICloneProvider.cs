/*
 * Declares what a clone provider offers clone sources: whether an original is cloned (as a
 * CTriState), registering an original with its clone, looking up a clone, and registering or
 * deregistering a clone still in progress together with a re-entry point.
 */
namespace LANTAVIA.Libraries.Core
{
	public interface ICloneProvider
	{
		CTriState IsCloned(ICloneSource original);
		bool Register(ICloneSource original, ICloneSource clone);
		ICloneSource SelfCloneOf(ICloneSource original);

		bool RegisterInProgress(ICloneSource original, ICloneSource clone, ICloneReEntryPoint reEntryPoint);
		bool DeregisterInProgress(ICloneSource original);
	}
}
