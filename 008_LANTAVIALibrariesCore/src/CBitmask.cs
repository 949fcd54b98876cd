using System;
using System.Globalization;

namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// A mask of up to 64 bits, written as a decimal number or as hex with "0x", for example
	/// "5" or "0x05" for the bits 0 and 2.
	/// </summary>
	public class CBitmask
	{
		private ulong m_Mask;

		private CBitmask(ulong mask)
		{
			m_Mask = mask;
		}

		/// <summary>
		/// Throws a FormatException or OverflowException for text that isn't such a number.
		/// </summary>
		public static CBitmask Parse(string szValue)
		{
			szValue = szValue.Trim();
			if (szValue.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
				return new CBitmask(ulong.Parse(szValue.Substring(2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture));
			return new CBitmask(ulong.Parse(szValue, NumberStyles.None, CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// False for a bit outside 0 to 63.
		/// </summary>
		public bool IsSet(int nBit)
		{
			if (nBit < 0 || nBit > 63)
				return false;
			return (m_Mask & ((ulong)1 << nBit)) != 0;
		}
	}
}
