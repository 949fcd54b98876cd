using System;

namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// Tolerance used by CVariantValue.CompareInterval. The empty interval compares exactly; an
	/// interval with an epsilon takes two numbers that differ by no more than it as pvEpsilon. An
	/// empty value, such as text that did not parse, cannot be compared.
	/// </summary>
	[Serializable]
	public class CValueInterval
	{
		public static readonly CValueInterval Empty = new CValueInterval(0.0);

		private double m_Epsilon;

		public CValueInterval(double epsilon)
		{
			m_Epsilon = Math.Abs(epsilon);
		}

		public CVariantValue.eCompare Compare(CVariantValue val1, CVariantValue val2)
		{
			if (val1.IsEmpty || val2.IsEmpty)
				return CVariantValue.eCompare.pvNonCompare;
			if (val1.DataType != val2.DataType)
				return CVariantValue.eCompare.pvDiffTypes;

			CVariantValue.eCompare res = CVariantValue.Compare(val1, val2);
			if (res == CVariantValue.eCompare.pvEqual || m_Epsilon == 0.0 || (!val1.IsFloating && !val1.IsInteger))
				return res;

			double fValue1 = 0.0;
			double fValue2 = 0.0;
			if (val1.GetConvertValue(ref fValue1) == CVariantValue.eConvertValue.pvFailed
				|| val2.GetConvertValue(ref fValue2) == CVariantValue.eConvertValue.pvFailed)
				return CVariantValue.eCompare.pvNonCompare;
			if (Math.Abs(fValue1 - fValue2) <= m_Epsilon)
				return CVariantValue.eCompare.pvEpsilon;
			return res;
		}
	}
}
