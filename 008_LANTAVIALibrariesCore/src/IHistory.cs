/*
 * Declares a history keyed by originator, with states saved and restored per originator and
 * originators registered or checked for registration. A second SaveState overload takes an extra
 * new state, and Deregister takes no argument.
 */
namespace LANTAVIA.Libraries.Core
{
	public interface IHistory
	{
		IHistoryOriginator GetOriginator(IHistoryOriginator originator);
		bool SaveState(IHistoryOriginator originator, IHistoryState state);
		bool SaveState(IHistoryOriginator originator, IHistoryState state, IHistoryState newState);
		IHistoryState RestoreState(IHistoryOriginator originator);
		bool IsRegistered(IHistoryOriginator originator);
		IHistoryOriginator Register(IHistoryOriginator originator);
		void Deregister();
	}
}
