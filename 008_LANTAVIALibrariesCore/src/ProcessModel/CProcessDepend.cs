using LANTAVIA.Libraries.Core;

namespace LANTAVIA.Libraries.ProcessModel
{
	/// <summary>
	/// A dependency of a process item on a value; Value is read anew on each access.
	/// </summary>
	public abstract class CProcessDepend : ICloneSource
	{
		public abstract CProcessValue Value { get; }

		public abstract ICloneSource SelfClone(ICloneProvider provider);
		public abstract bool Resume(ICloneReEntryPoint reEntryPoint, ICloneSource original, ICloneProvider provider);
	}

	/// <summary>
	/// A dependency on a fixed text.
	/// </summary>
	public class CConstDepend : CProcessDepend
	{
		private CProcessValue m_Value;

		public CConstDepend(string szValue)
		{
			m_Value = new CProcessValue(szValue);
		}

		public override CProcessValue Value
		{
			get { return m_Value; }
		}

		public override ICloneSource SelfClone(ICloneProvider provider)
		{
			CConstDepend clone = new CConstDepend(m_Value.ToString());
			provider.Register(this, clone);
			return clone;
		}

		/// <summary>
		/// A constant holds nothing that could be left to copy.
		/// </summary>
		public override bool Resume(ICloneReEntryPoint reEntryPoint, ICloneSource original, ICloneProvider provider)
		{
			return true;
		}
	}

	public class CCloneDependProvider
	{
		/// <summary>
		/// The provider's clone of the dependency; null stays null.
		/// </summary>
		public static CProcessDepend SelfCloneOf(ICloneProvider provider, CProcessDepend original)
		{
			if (original == null)
				return null;
			return (CProcessDepend)provider.SelfCloneOf(original);
		}
	}
}
