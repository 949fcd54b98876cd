/*
 * A contract for a type with explicit Construct and Destruct calls and an IsNull flag, where
 * Construct reports success as bool.
 */
namespace LANTAVIA.Libraries.Core
{
	public interface INullableType
	{
		bool Construct();
		void Destruct();

		bool IsNull {
			get;
		}
	}
}
