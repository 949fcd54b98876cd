/*
 * Wraps one boxed value, normally a Boolean, Char, integer, Single, Double or String, where null
 * means empty, and provides typed conversion, culture-tolerant parsing, ordering and formatting
 * over it. Nearly every construction and conversion passes through the private Convert(object,
 * TypeCode, bool). For text, it checks the empty marker, then the IEEE infinity and NaN tokens,
 * then the numeric shape from TypeToParse, then normalises the decimal mark and maps extreme-value
 * text, and only then calls Convert.ChangeType invariantly; any exception yields an empty value.
 * The static constructor builds the token tables that parsing reads and captures the culture used
 * by the parameterless ToString. Comparison operators act only on two values of the same TypeCode.
 */
using System;
using System.Globalization;
using System.Xml;

namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// Holds the value in m_Value, where null means empty, plus an optional m_Precision; the
	/// comparison operators and Equals look only at the held values, never at the precision.
	/// </summary>
	[Serializable]
	public class CVariantValue
	{
		#region public enum eCompare
		/// <summary>
		/// Compare returns pvEqual, pvGreater, pvLess or pvDiffTypes; the lexical and generic
		/// string comparers return only pvEqual, pvLess or pvGreater.
		/// </summary>
		public enum eCompare
		{
			pvNonCompare = 0,       // Erreur de Comparaison
			pvEqual      = 1,       // Egalite
			pvEpsilon    = 2,       // Egalite a Epsilon pres
			pvNotEqual   = 3,       // Valeurs non equivalentes
			pvLess       = 4,       // Inferieur
			pvGreater    = 5,       // Supperieur
			pvDiffTypes  = 6        // Valeurs de type different
		}
		#endregion

		#region public enum eOverwrite
		public enum eOverwrite
		{
			pvNoOverwrite = 0,      // Aucune modification de la variable active
			pvConvert = 1,			// Conversion dans le type de l'objet original
			pvOverwriteEmpty = 2,	// Ecrasement seulement si la variable est vide
			pvOverwrite = 3			// On la remplace enti?rement avec le type de l'objet
		}
		#endregion

		#region public enum eConvertValue
		/// <summary>
		/// pvSucceeded means the source was taken as is because the target was empty or already of
		/// that type. pvTypeChanged means a conversion call gave a non-null result, even to the
		/// type already held. pvFailed means the source was empty or the conversion gave null.
		/// </summary>
		public enum eConvertValue
		{
			pvFailed = 0,
			pvTypeChanged = 1,
			pvSucceeded = 2
		}
		#endregion

		#region public definition
		/// <summary>
		/// Min, Max, NaN, the infinity factories and MinValue/MaxValue return this same shared
		/// instance, not a fresh copy, when they have no value to give. Static field initializers
		/// run before the static constructor body; this works because converting null returns
		/// before any token table is read.
		/// </summary>
		public static readonly CVariantValue Empty = new CVariantValue((object)null); // variable partagee

		/// <summary>
		/// ToString writes this for an empty value or a formatting exception, and Convert reads it
		/// back as empty, so an empty value survives a round trip through text.
		/// </summary>
		public const string cEmptyString = "#NDEF#";
		/// <summary>
		/// Fixed at type initialisation: NaN in its invariant form, the two infinities in the
		/// XmlConvert form. ToString writes them for special floating values while IsStronglyIEEE
		/// holds.
		/// </summary>
		public static readonly string cNaNString;
		public static readonly string cNegativeInfinityString;
		public static readonly string cPositiveInfinityString;

		/// <summary>
		/// Never reassigned, so it stays true: ToString writes the tokens for NaN and infinities,
		/// and IsInfinity accepts only the XmlConvert spellings and refuses the invariant ones.
		/// </summary>
		private static bool IsStronglyIEEE = true;

		/// <summary>
		/// Pairs a type name with its TypeCode for lookup by name.
		/// </summary>
		protected struct TTypeTableItem
		{
			public string name;
			public TypeCode type;
			public TTypeTableItem(string name, TypeCode type)
			{
				this.name = name;
				this.type = type;
			}
		}

		/// <summary>
		/// Lists twelve type codes, each named by its own TypeCode.ToString(), so StringToType
		/// inverts TypeToString for exactly these. Empty, SByte, Decimal, DateTime and the others
		/// are absent: IsSupportedType is false for them, and StringToType maps their names to
		/// Empty.
		/// </summary>
		private static TTypeTableItem[] m_TypeTable = new TTypeTableItem[]
			{
				new TTypeTableItem( TypeCode.Boolean.ToString(), TypeCode.Boolean),
				new TTypeTableItem( TypeCode.Char.ToString(), TypeCode.Char),
				new TTypeTableItem( TypeCode.Byte.ToString(), TypeCode.Byte),
				new TTypeTableItem( TypeCode.Int16.ToString(), TypeCode.Int16),
				new TTypeTableItem( TypeCode.UInt16.ToString(), TypeCode.UInt16),
				new TTypeTableItem( TypeCode.Int32.ToString(), TypeCode.Int32),
				new TTypeTableItem( TypeCode.UInt32.ToString(), TypeCode.UInt32),
				new TTypeTableItem( TypeCode.Int64.ToString(), TypeCode.Int64),
				new TTypeTableItem( TypeCode.UInt64.ToString(), TypeCode.UInt64),
				new TTypeTableItem( TypeCode.Single.ToString(), TypeCode.Single),
				new TTypeTableItem( TypeCode.Double.ToString(), TypeCode.Double),
				new TTypeTableItem( TypeCode.String.ToString(), TypeCode.String)
			};

		// Constants used for parsing
		private static string[] m_Infinity = null;
		/// <summary>
		/// Filled by the static constructor; IsInfinity and IsNaN match text against these tables
		/// by exact, case-sensitive equality.
		/// </summary>
		private static string[] m_NaN = null;

		#endregion

		/// <summary>
		/// Builds the special-value tokens and the parsing tables made from them, and captures the
		/// culture for the parameterless ToString; all of this must exist before Convert parses any
		/// text.
		/// </summary>
		static CVariantValue()
		{
			CVariantValue.cNaNString = float.NaN.ToString(CultureInfo.InvariantCulture);

			CVariantValue.cNegativeInfinityString = XmlConvert.ToString(float.NegativeInfinity);
			CVariantValue.cPositiveInfinityString = XmlConvert.ToString(float.PositiveInfinity);

			// Constants used for parsing
			CVariantValue.m_Infinity = null;
			CVariantValue.m_NaN = null;

			// CurrentCulture is read once, on the thread that first touches the type, so later
			// culture changes do not reach ToString().
			m_Culture = CultureInfo.CurrentCulture;

			// IsInfinity depends on this order: negative forms fill the first half and positive
			// forms the second, with the XmlConvert spelling at indexes 0 and 2.
			CVariantValue.m_Infinity = new string[]
				{
					CVariantValue.cNegativeInfinityString,
					float.NegativeInfinity.ToString(CultureInfo.InvariantCulture),
					CVariantValue.cPositiveInfinityString,
					float.PositiveInfinity.ToString(CultureInfo.InvariantCulture)				
				};
			CVariantValue.m_NaN = new string[] { CVariantValue.cNaNString };
		}

		#region internal data
		/// <summary>
		/// For strings this is the maximum length, for Single and Double the rounding step; 0 means
		/// none. Only the copy constructor and Clone carry it over, and the converting constructors
		/// start it at 0.
		/// </summary>
		private double  m_Precision = 0.0f;
		/// <summary>
		/// Null means empty; otherwise the boxed value whose runtime type gives DataType.
		/// </summary>
		protected object m_Value = null;
		#endregion

		#region construction/destruction

		private CVariantValue()
		{
		}

		/// <summary>
		/// Starts at the zero that Null gives for the type; a type that ChangeType cannot build
		/// from a long, such as DateTime, leaves the value empty.
		/// </summary>
		public CVariantValue(TypeCode type)
		{
			m_Value = Null(type);
		}

		/// <summary>
		/// The target is the source's own TypeCode, so Convert returns the object unchanged; this
		/// is how values of types outside the table, such as Decimal, can be stored.
		/// </summary>
		public CVariantValue(object objValue)
		{
			m_Value = Convert(objValue, GetTypeCode(objValue));
		}

		/// <summary>
		/// Converts into the requested type; an out-of-range value leaves the result empty, e.g.
		/// 300 as Byte overflows in ChangeType and gives empty.
		/// </summary>
		public CVariantValue(long nValue, TypeCode type)
		{
			m_Value = Convert(nValue, type);
		}

		public CVariantValue(int nValue, TypeCode type)
		{
			m_Value = Convert(nValue, type);
		}

		/// <summary>
		/// A double sent to an integer type goes through ChangeType, which rounds to the nearest
		/// even integer, so 2.5 as Int32 is 2; sent to String, it is written invariantly with the
		/// IEEE tokens.
		/// </summary>
		public CVariantValue(double fValue, TypeCode type)
		{
			m_Value = Convert(fValue, type);
		}

		public CVariantValue(object objValue, TypeCode type)
		{
			m_Value = Convert(objValue, type);
		}

		public CVariantValue(string szValue, TypeCode type)
		{
			// Convert turns "" into empty, so empty text for a non-string type is mapped to the
			// type's zero first; the text is not trimmed here, unlike in Parse.
			if (type != TypeCode.String && szValue == string.Empty)
				m_Value = Convert(0L, type);
			else 
				m_Value = Convert(szValue, type);
		}

		public CVariantValue(CVariantValue val)
		{
			// The cast to object compares references and bypasses the overloaded ==; a null source
			// leaves this value empty with precision 0.
			if ((object)val == null)
				return;
			
			m_Value = val.m_Value;
			m_Precision = val.m_Precision;
		}

		/// <summary>
		/// Goes through the copy constructor, so the precision is kept.
		/// </summary>
		public CVariantValue Clone()
		{
			return new CVariantValue(this);
		}

		#endregion

		#region Various Helpers
		/// <summary>
		/// Gives the minimum constant of each type; String uses a one-character string of
		/// char.MinValue, and codes outside the switch give null. Read by MinValue and by
		/// IsMinValue while parsing.
		/// </summary>
		private static object MinObjValue(TypeCode type)
		{
			switch (type)
			{
				case TypeCode.Empty:	return null;
				case TypeCode.Boolean:	return false;
				case TypeCode.Char:		return char.MinValue;
				case TypeCode.Byte:		return byte.MinValue;
				case TypeCode.Int16:	return short.MinValue;
				case TypeCode.UInt16:	return ushort.MinValue;
				case TypeCode.Int32:	return int.MinValue;
				case TypeCode.UInt32:	return uint.MinValue;
				case TypeCode.Int64:	return long.MinValue;
				case TypeCode.UInt64:	return ulong.MinValue;
				case TypeCode.Single:	return float.MinValue;
				case TypeCode.Double:	return double.MinValue;
				case TypeCode.String:	return char.MinValue.ToString();	
				default: return null;
			}
		}

		/// <summary>
		/// Mirror of MinObjValue with the maxima.
		/// </summary>
		private static object MaxObjValue(TypeCode type)
		{
			switch (type)
			{
				case TypeCode.Empty:	return null;
				case TypeCode.Boolean:	return true;
				case TypeCode.Char:		return char.MaxValue;
				case TypeCode.Byte:		return byte.MaxValue;
				case TypeCode.Int16:	return short.MaxValue;
				case TypeCode.UInt16:	return ushort.MaxValue;
				case TypeCode.Int32:	return int.MaxValue;
				case TypeCode.UInt32:	return uint.MaxValue;
				case TypeCode.Int64:	return long.MaxValue;
				case TypeCode.UInt64:	return ulong.MaxValue;
				case TypeCode.Single:	return float.MaxValue;
				case TypeCode.Double:	return double.MaxValue;
				case TypeCode.String:	return char.MaxValue.ToString();	
				default: return null;
			}
		}

		/// <summary>
		/// objValue is overwritten with the minimum even when false is returned. Only text equal to
		/// the invariant formatting of the minimum yields the constant itself, without ChangeType.
		/// Non-floating values are formatted by their own ToString(), which ignores the culture
		/// argument.
		/// </summary>
		private static bool IsMinValue(string szValue, TypeCode type, ref object objValue)
		{
			objValue = MinObjValue(type);
			if (objValue == null)
				return false;

			if (ToString(objValue, CultureInfo.InvariantCulture) == szValue)
				return true;
			return false;
		}

		/// <summary>
		/// Same test against the maximum; in Convert it runs only after IsMinValue returned false.
		/// </summary>
		private static bool IsMaxValue(string szValue, TypeCode type, ref object objValue)
		{
			objValue = MaxObjValue(type);
			if (objValue == null)
				return false;

			if (ToString(objValue, CultureInfo.InvariantCulture) == szValue)
				return true;
			return false;
		}

		private static bool IsInfinity(string szValue, TypeCode type, ref object objValue)
		{
			objValue = null;
			if (IsFloatingType(type))
			{
				int nIndex = Array.IndexOf(m_Infinity, szValue);
				if (nIndex == -1)
					return false;

				// With four tokens the step is 2, and index / 2 gives 0 for negative and 1 for
				// positive: the XmlConvert positive form at index 2 gives 2 / 2 = 1, positive
				// infinity. Odd indexes hold the invariant spellings, and they are refused while
				// IsStronglyIEEE holds.
				int nStep = m_Infinity.Length / 2;
				if (IsStronglyIEEE && (nIndex % nStep != 0))
					return false;
				nIndex /= nStep;

				if (type == TypeCode.Single)
					objValue = (nIndex == 0 ? float.NegativeInfinity : float.PositiveInfinity);
				else
					objValue = (nIndex == 0 ? double.NegativeInfinity : double.PositiveInfinity);
			}
			return objValue != null;
		}

		/// <summary>
		/// Matches only the invariant NaN token, and only for a Single or Double target; otherwise
		/// objValue stays null.
		/// </summary>
		private static bool IsNaN(string szValue, TypeCode type, ref object objValue)
		{
			objValue = null;

			if (IsFloatingType(type))
			{
				int nIndex = Array.IndexOf(m_NaN, szValue);
				if (nIndex == -1)
					return false;

				if (type == TypeCode.Single)
					objValue = float.NaN;
				else
					objValue = double.NaN;
			}
			return objValue != null;
		}

		/// <summary>
		/// Formats floating values in the given culture, replacing NaN and infinities with the
		/// shared tokens when toIEEE is set; every other type uses its own ToString(). A null value
		/// makes ToString() throw, and the catch turns that, like any other failure, into
		/// cEmptyString.
		/// </summary>
		private static string ToString(object objValue, CultureInfo culture, bool toIEEE)
		{
			try
			{
				TypeCode type = GetTypeCode(objValue);

				if (type == TypeCode.Double)
				{
					double val = (double)objValue;
					if (toIEEE)
					{
						if (double.IsNaN(val))
							return cNaNString;
						if (double.IsNegativeInfinity(val))
							return cNegativeInfinityString;
						if (double.IsPositiveInfinity(val))
							return cPositiveInfinityString;
					}
					return val.ToString(culture);
				}
				if (type == TypeCode.Single)
				{
					float val = (float)objValue;
					if (toIEEE)
					{
						if (float.IsNaN(val))
							return cNaNString;
						if (float.IsNegativeInfinity(val))
							return cNegativeInfinityString;
						if (float.IsPositiveInfinity(val))
							return cPositiveInfinityString;
					}
					return val.ToString(culture);
				}
				return objValue.ToString();
			}
			catch (Exception exc)
			{
				return cEmptyString;
			}
		}

		private static string ToString(object objValue, CultureInfo culture)
		{
			return ToString(objValue, culture, IsStronglyIEEE);
		}

		/// <summary>
		/// Normalises text to use '.' as the decimal point before it is parsed invariantly. With
		/// one comma and no later point, the comma is the decimal, and "1.234,5" becomes "1234.5".
		/// Several commas are the decimal mark only when a point comes before them, so
		/// "1,234,567.8" stays unchanged. In "1,234.5" the single comma comes before the point, so
		/// the text is left as is.
		/// </summary>
		private static string ConvertCulture(string szValue)
		{
			// Verifier si on doit transformer la chaine
			int nLastComma = szValue.LastIndexOf(",");
			int nComma = szValue.IndexOf(",");
			int nPoint = szValue.IndexOf(".");

			bool bToChange = false;
			// No comma: the text already uses '.' or has no separator, as in "1.5" or "15".
			if (nLastComma == -1)
			{
				bToChange = false;
			}
			else if (nLastComma == nComma)
			{
				// A single comma is the decimal mark unless a point follows it, so "2,5" changes
				// and "1,234.5" does not.
				bToChange = (nPoint == -1 || nPoint < nLastComma);
			}
			else
			{
				// Several commas are grouping unless a point precedes them, so "1,234,567.8" and
				// "1,234,567" stay as they are.
				bToChange = (nPoint != -1 && nPoint < nLastComma);
			}

			if (bToChange == false)
				return szValue;

			// Points before a decimal comma are grouping and are dropped before the comma becomes
			// the point, so "1.234.567,8" ends as "1234567.8".
			if (nPoint != -1)
				szValue = szValue.Replace(".", string.Empty);
			if (nLastComma != -1)
				szValue = szValue.Replace(",", ".");

			return szValue;
		}

		/// <summary>
		/// Every pair is accepted here; conversions that cannot succeed fail later inside
		/// ChangeType and come back as null.
		/// </summary>
		private static bool CanConvertFrom(TypeCode from, TypeCode to)
		{
			return true;
		}

		/// <summary>
		/// Strings longer than precision are cut to that length, e.g. "abcdef" with 3 gives "abc";
		/// non-strings, short strings and precision 0 come back unchanged.
		/// </summary>
		private static object AdjustPrecision(object objValue, int precision)
		{
			TypeCode type = GetTypeCode(objValue);

			if (type != TypeCode.String || precision == 0)
				return objValue;

			string szValue = (string)objValue;
			if (szValue.Length <= precision)
				return objValue;

			return szValue.Substring(0, precision);
		}

		private static object Convert(object objValue, TypeCode type, bool silent)
		{
			try
			{
				// A null source or an Empty target always gives empty.
				if (objValue == null || type == TypeCode.Empty)
					return null;

				TypeCode cur = GetTypeCode(objValue);
				// A value of the same type is returned as is, with no range or length check.
				if (cur == type)
					return objValue;

				if (!CanConvertFrom(cur, type))
					return null;

				if (cur == TypeCode.String)
				{
					string szValue = (string)objValue;
					// Both "" and the cEmptyString marker parse as empty, matching what ToString
					// writes for an empty value.
					if (szValue == string.Empty || szValue == cEmptyString)
						return null;

					object nonString = null;
					// The special tokens are tried before the shape check, because TypeToParse
					// reports letters outside an exponent as String.
					if (IsInfinity(szValue, type, ref nonString))
						return nonString;
					else if (IsNaN(szValue, type, ref nonString))
						return nonString;

					// Text that is not shaped like a number is refused for every non-string
					// target, so "True" never becomes a Boolean and "a" never becomes a Char here.
					if (type != TypeCode.String && TypeToParse(szValue) == TypeCode.String)
						return null;

					// Normalises the decimal mark to '.' so that the invariant parse below accepts
					// text such as "2,5".
					szValue = ConvertCulture(szValue);

					object val = null;
					// Text equal to the invariant form of an extreme maps straight to the
					// constant.
					if (IsMinValue(szValue, type, ref val) || IsMaxValue(szValue, type, ref val))
						return val;

					// Parses invariantly; a shape that TypeToParse accepts can still fail here,
					// e.g. "1.5" to Int32 throws a FormatException and ends as empty.
					return System.Convert.ChangeType(szValue, type, CultureInfo.InvariantCulture);
				}
				else if (type == TypeCode.String)
				{
					// A non-text value converted to text is written invariantly, with the IEEE
					// tokens while IsStronglyIEEE holds.
					return ToString(objValue, CultureInfo.InvariantCulture);
				}

				// Number-to-number goes through ChangeType, which rounds floats to the nearest
				// even integer and throws on overflow, so 1e10 to Int32 ends as empty.
				return System.Convert.ChangeType(objValue, type);
			}
			catch(Exception exc)
			{
			}
			// Reached only from the catch: every exception is swallowed and reported as an empty
			// result.
			return null;
		}

		private static object Convert(object objValue, TypeCode type)
		{
			return Convert(objValue, type, false);
		}

		/// <summary>
		/// Zero of a type: null for Empty, "" for String, otherwise 0L converted, which gives false
		/// for Boolean and the null character for Char.
		/// </summary>
		private static object Null(TypeCode type)
		{
			if (type == TypeCode.Empty)
				return null;
			if (type == TypeCode.String)
				return string.Empty;
			return Convert(0L, type);
		}

		/// <summary>
		/// String precision is the maximum length, so precision 3 turns "abcdef" into "abc".
		/// Floating precision is a step size, so a step of 0.5 turns 2.3 into 2.5. A zero step leaves
		/// the value as it is.
		/// </summary>
		private static CVariantValue RoundPrecision(CVariantValue val)
		{
			if (val.IsString)
			{
				// The cast truncates, so a string precision of 3.7 acts as 3.
				int precision = (int)val.m_Precision;

				if (val.m_Precision == 0)
					return val.Clone();

				// For a string value, ToString returns the text itself.
				string valueString = val.ToString();

				if (valueString.Length <= precision)
					return val.Clone();

				return new CVariantValue(valueString.Substring(0, precision), TypeCode.String);
			}
			else if (val.IsFloating && val.m_Precision != 0)
			{
				double f = System.Convert.ToDouble(val.m_Value);
				// Math.Round sends halves to the even neighbour, so with step 1 the value 2.5
				// becomes 2 and 3.5 becomes 4; the result is converted back to the original
				// floating type and carries no precision.
				f = System.Math.Round(f / val.m_Precision) * val.m_Precision;
				return new CVariantValue(f, val.DataType);
			}
			// Integers, Boolean, Char, empty values and floats with step 0 come back as unchanged
			// copies.
			return val.Clone();
		}

		#endregion

		#region Protected Type Casting Helper members
		/// <summary>
		/// val must not be null; an empty value gives Empty.
		/// </summary>
		protected static TypeCode GetTypeCode(CVariantValue val)
		{
			if (val.IsEmpty)
				return TypeCode.Empty;
			return System.Type.GetTypeCode(val.m_Value.GetType());
		}

		protected static TypeCode GetTypeCode(object objValue)
		{
			if (objValue == null)
				return TypeCode.Empty;
			return System.Type.GetTypeCode(objValue.GetType());
		}

		protected static bool IsEqualType(object objValue1, object objValue2)
		{
			return GetTypeCode(objValue1) == GetTypeCode(objValue2);
		}

		protected static bool IsEqualType(CVariantValue objValue1, CVariantValue objValue2)
		{
			// A null reference never matches, while two empty values do, since both are Empty.
			if ((object)objValue1 == null || (object)objValue2 == null)
				return false;
			return IsEqualType(objValue1.m_Value, objValue2.m_Value);
		}

		/// <summary>
		/// resValue is assigned before the null check, so on failure it has already become null;
		/// callers that must keep the old value save it first, as ConvertFrom does. pvTypeChanged
		/// is returned even when type equals the type already held.
		/// </summary>
		protected static eConvertValue Convert(object objValue, TypeCode type, ref object resValue)
		{
			try
			{
				if (objValue == null)
					return eConvertValue.pvFailed;

				resValue = Convert(objValue, type);

				if (resValue == null)
					return eConvertValue.pvFailed;

				return eConvertValue.pvTypeChanged;
			}
			catch (Exception exc)
			{
				return eConvertValue.pvFailed;
			}
		}

		/// <summary>
		/// The target type is the type of resValue's current content. An empty target takes
		/// objValue unchanged, so an empty variant given Int32 7 becomes Int32 7, with pvSucceeded.
		/// </summary>
		protected static eConvertValue Convert(object objValue, ref object resValue)
		{
			try
			{
				if (objValue == null)
					return eConvertValue.pvFailed;

				if (resValue == null || IsEqualType(objValue, resValue))
				{
					resValue = objValue;
					return eConvertValue.pvSucceeded;
				}
				return Convert(objValue, GetTypeCode(resValue), ref resValue);
			}
			catch(Exception exc)
			{
				return eConvertValue.pvFailed;
			}
		}

		/// <summary>
		/// Both outputs start as Double 0.0 so that ConvertFrom converts into Double. The result is
		/// true only when neither input is empty and both convert, and a failed output keeps 0.0.
		/// </summary>
		protected static bool ToFloating(CVariantValue val1, CVariantValue val2, ref CVariantValue floating1, ref CVariantValue floating2)
		{
			floating1 = new CVariantValue(TypeCode.Double);
			floating2 = new CVariantValue(TypeCode.Double);

			eConvertValue res1 = floating1.ConvertFrom(val1, true);
			eConvertValue res2 = floating2.ConvertFrom(val2, true);

			return (res1 != eConvertValue.pvFailed && res2 != eConvertValue.pvFailed);
		}

		#endregion

		#region Protected Implicit Type Casting members

		/// <summary>
		/// val must not be null. The current content fixes the target type, and on pvFailed the
		/// previous content is restored, so a failed conversion never empties this value. For
		/// example, Int32 5 given the string "12" becomes Int32 12 with pvTypeChanged, while "abc"
		/// leaves 5 and returns pvFailed.
		/// </summary>
		protected eConvertValue ConvertFrom(CVariantValue val, bool notifyLog)
		{
			if (val.IsEmpty)
				return eConvertValue.pvFailed;

			object objDefault = m_Value;
			eConvertValue res = Convert(val.m_Value, ref m_Value);
			if (res == eConvertValue.pvSucceeded)
				return res;
			if (res == eConvertValue.pvFailed)
				m_Value = objDefault;
			return res;
		}

		/// <summary>
		/// Always writes the IEEE tokens for special floating values, whatever IsStronglyIEEE
		/// holds.
		/// </summary>
		protected string ToIEEEString(CultureInfo culture)
		{
			return ToString(m_Value, culture, true);
		}

		/// <summary>
		/// Converts in place with no restore, so on failure the value becomes empty: Int32 300
		/// converted to Byte overflows and leaves this empty.
		/// </summary>
		internal eConvertValue ConvertTo(TypeCode type)
		{
			return Convert(m_Value, type, ref m_Value);
		}
		#endregion

		#region Comparison members

		/// <summary>
		/// Two null references, or two empty values, compare as equal. A single null reference
		/// is of no type, so it compares as neither equal nor ordered.
		/// </summary>
		protected static bool IsNullCompare(CVariantValue val1, CVariantValue val2)
		{
			// References are compared through object casts so that the overloaded operators are
			// not re-entered.
			if ((object)val1 == null && (object)val2 == null)
				return true;
			if ((object)val1 == null || (object)val2 == null)
				return false;
			if (val1.m_Value == null && val2.m_Value == null)
				return true;
			return false;
		}

		/// <summary>
		/// Values of different types are never equal, so Int32 5 and Int64 5 differ, and an empty
		/// value equals only another empty value. Floats use Equals, under which NaN equals NaN.
		/// </summary>
		public static bool operator == (CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return true;

			if (!IsEqualType(val1, val2))
				return false;

			switch (GetTypeCode(val1))
			{
				case TypeCode.Boolean:	return (bool)val1.m_Value == (bool)val2.m_Value;
				case TypeCode.Char:		return (char)val1.m_Value == (char)val2.m_Value;
				case TypeCode.Byte:		return (byte)val1.m_Value == (byte)val2.m_Value;
				case TypeCode.Int16:	return (short)val1.m_Value == (short)val2.m_Value;
				case TypeCode.UInt16:	return (ushort)val1.m_Value == (ushort)val2.m_Value;
				case TypeCode.Int32:	return (int)val1.m_Value == (int)val2.m_Value;
				case TypeCode.UInt32:	return (uint)val1.m_Value == (uint)val2.m_Value;
				case TypeCode.Int64:	return (long)val1.m_Value == (long)val2.m_Value;
				case TypeCode.UInt64:	return (ulong)val1.m_Value == (ulong)val2.m_Value;
				case TypeCode.Single:	return val1.m_Value.Equals(val2.m_Value);
				case TypeCode.Double:	return val1.m_Value.Equals(val2.m_Value);
				case TypeCode.String:	return (string)val1.m_Value == (string)val2.m_Value;
				default: return false;
			}
		}
		
		public static bool operator != (CVariantValue val1, CVariantValue val2)
		{
			return !(val1 == val2);
		}

		/// <summary>
		/// Same null and type gate as ==. Floats check equality through Equals, so NaN counts as
		/// equal to NaN, before testing &gt;; strings use the ordinal CompareLexicoString.
		/// </summary>
		public static bool operator >= (CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return true;

			if (!IsEqualType(val1, val2))
				return false;

			switch (GetTypeCode(val1))
			{
				case TypeCode.Boolean:	return false;
				case TypeCode.Char:		return (char)val1.m_Value >= (char)val2.m_Value;
				case TypeCode.Byte:		return (byte)val1.m_Value >= (byte)val2.m_Value;
				case TypeCode.Int16:	return (short)val1.m_Value >= (short)val2.m_Value;
				case TypeCode.UInt16:	return (ushort)val1.m_Value >= (ushort)val2.m_Value;
				case TypeCode.Int32:	return (int)val1.m_Value >= (int)val2.m_Value;
				case TypeCode.UInt32:	return (uint)val1.m_Value >= (uint)val2.m_Value;
				case TypeCode.Int64:	return (long)val1.m_Value >= (long)val2.m_Value;
				case TypeCode.UInt64:	return (ulong)val1.m_Value >= (ulong)val2.m_Value;
				case TypeCode.Single:	return val1.m_Value.Equals(val2.m_Value) || (float)val1.m_Value > (float)val2.m_Value;
				case TypeCode.Double:	return val1.m_Value.Equals(val2.m_Value) || (double)val1.m_Value > (double)val2.m_Value;
				case TypeCode.String:
					eCompare comp = CompareLexicoString((string)val1.m_Value, (string)val2.m_Value);
					return (comp == eCompare.pvEqual || comp == eCompare.pvGreater);
				default: return false;
			}
		}

		/// <summary>
		/// Once both values are non-empty and of one type, this is the negation of &gt;=. Two empty
		/// values and mismatched types give false here, so &lt; is not the plain complement of
		/// &gt;= in those cases.
		/// </summary>
		public static bool operator < (CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return false;

			if (!IsEqualType(val1, val2))
				return false;

			return !(val1 >= val2);
		}

		/// <summary>
		/// Mirror of &gt;=, with float equality from Equals and string order from
		/// CompareLexicoString.
		/// </summary>
		public static bool operator <= (CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return true;

			if (!IsEqualType(val1, val2))
				return false;

			switch (GetTypeCode(val1))
			{
				case TypeCode.Boolean:	return false;
				case TypeCode.Char:		return (char)val1.m_Value <= (char)val2.m_Value;
				case TypeCode.Byte:		return (byte)val1.m_Value <= (byte)val2.m_Value;
				case TypeCode.Int16:	return (short)val1.m_Value <= (short)val2.m_Value;
				case TypeCode.UInt16:	return (ushort)val1.m_Value <= (ushort)val2.m_Value;
				case TypeCode.Int32:	return (int)val1.m_Value <= (int)val2.m_Value;
				case TypeCode.UInt32:	return (uint)val1.m_Value <= (uint)val2.m_Value;
				case TypeCode.Int64:	return (long)val1.m_Value <= (long)val2.m_Value;
				case TypeCode.UInt64:	return (ulong)val1.m_Value <= (ulong)val2.m_Value;
				case TypeCode.Single:	return val1.m_Value.Equals(val2.m_Value) || (float)val1.m_Value < (float)val2.m_Value;
				case TypeCode.Double:	return val1.m_Value.Equals(val2.m_Value) || (double)val1.m_Value < (double)val2.m_Value;
				case TypeCode.String:		
					eCompare comp = CompareLexicoString((string)val1.m_Value, (string)val2.m_Value);
					return (comp == eCompare.pvEqual || comp == eCompare.pvLess);
				default: return false;
			}
		}

		/// <summary>
		/// Negation of &lt;=, behind the same gates as &lt;.
		/// </summary>
		public static bool operator > (CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return false;

			if (!IsEqualType(val1, val2))
				return false;

			return !(val1 <= val2);
		}
		
		/// <summary>
		/// Ordinal comparison by UTF-16 code unit. The loop stops at the first difference, and if
		/// there is none within the shorter length, the shorter string is less. "abc" against "abd"
		/// stops at index 2 with 'c' &lt; 'd', giving pvLess; "abc" against "ab" ends with i equal
		/// to the second length, giving pvGreater.
		/// </summary>
		public static eCompare CompareLexicoString   (string str1, string str2)
		{
			int length = Math.Min(str1.Length, str2.Length);
			int i = 0;
			for (i = 0; i < length; i++)
			{
				if (str1[i] != str2[i])
					break;
			}
			if (i == length && str1.Length == str2.Length)
				return eCompare.pvEqual;
			else if (i < str1.Length && i < str2.Length)
			{
				if (str1[i] <= str2[i])
					return eCompare.pvLess;
				return eCompare.pvGreater;
			}
			else if (i == str2.Length)
				return eCompare.pvGreater;
			return eCompare.pvLess;
		}

		/// <summary>
		/// Same walk as CompareLexicoString after upper-casing each character with the current
		/// culture's char.ToUpper, so "abc" and "ABC" are pvEqual.
		/// </summary>
		public static eCompare CompareLexicoNoCaseString   (string str1, string str2)
		{
			int length = Math.Min(str1.Length, str2.Length);
			int i = 0;
			for (i = 0; i < length; i++)
			{
				if (char.ToUpper(str1[i]) != char.ToUpper(str2[i]))
					break;
			}
			if (i == length && str1.Length == str2.Length)
				return eCompare.pvEqual;
			else if (i < str1.Length && i < str2.Length)
			{
				if (char.ToUpper(str1[i]) <= char.ToUpper(str2[i]))
					return eCompare.pvLess;
				return eCompare.pvGreater;
			}
			else if (i == str2.Length)
				return eCompare.pvGreater;
			return eCompare.pvLess;
		}

		/// <summary>
		/// Both texts are parsed as Double through the string constructor, so text that does not
		/// parse leaves that side empty; the result comes from the Compare of CValueInterval.Empty.
		/// </summary>
		public static eCompare CompareNumericString  (string str1, string str2)
		{
			CVariantValue convVal1 = new CVariantValue(str1, TypeCode.Double);
			CVariantValue convVal2 = new CVariantValue(str2, TypeCode.Double);
			return convVal1.CompareInterval(convVal2);
		}

		/// <summary>
		/// Length decides first, so "9" is less than "10" and "zz" is less than "abc"; only strings
		/// of equal length are compared character by character.
		/// </summary>
		public static eCompare CompareGenericString  (string str1, string str2)
		{
			if (str1.Length != str2.Length)
			{
				if (str1.Length <= str2.Length)
					return eCompare.pvLess;
				else
					return eCompare.pvGreater;
			}

			int i = 0;
			for (i = 0; i < str1.Length; i++)
			{
				if (str1[i] != str2[i])
					break;
			}
			if (i == str1.Length)
				return eCompare.pvEqual;
			else if (str1[i] <= str2[i])
				return eCompare.pvLess;
			else
				return eCompare.pvGreater;
		}

		/// <summary>
		/// Neither argument may be null. Values of different DataType give pvDiffTypes before any
		/// comparison, and two empty values are pvEqual.
		/// </summary>
		public static eCompare Compare(CVariantValue val1, CVariantValue val2)
		{
			if (val1.DataType != val2.DataType)
				return eCompare.pvDiffTypes;

			if (val1 == val2)
				return eCompare.pvEqual;
			if (val1 > val2)
				return eCompare.pvGreater;
			return eCompare.pvLess;
		}

		/// <summary>
		/// Returns one of the argument instances, not a copy, or the shared Empty when both are
		/// null or empty or their types differ; on a tie val1 is returned.
		/// </summary>
		public static CVariantValue Min(CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return Empty;

			if (!IsEqualType(val1, val2))
				return Empty;

			if (val1 > val2)
				return val2;
			return val1;
		}

		/// <summary>
		/// Same gates as Min; on a tie val2 is returned.
		/// </summary>
		public static CVariantValue Max(CVariantValue val1, CVariantValue val2)
		{
			if (IsNullCompare(val1, val2))
				return Empty;

			if (!IsEqualType(val1, val2))
				return Empty;

			if (val1 > val2)
				return val1;
			return val2;
		}

		/// <summary>
		/// Uses the overloaded ==, so precision is ignored and values of different types are never
		/// equal.
		/// </summary>
		public override bool Equals(object obj)
		{
			return (obj is CVariantValue) && ((CVariantValue) obj == this);
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		#endregion

		#region Global External aid (Type Information)
		public static bool IsFloatingType(TypeCode typecode)
		{
			switch (typecode)
			{
				case TypeCode.Single: return true;
				case TypeCode.Double: return true;	
			}
			return false;
		}

		/// <summary>
		/// Char counts as an integer here, so Or and PleaseABit accept Char values.
		/// </summary>
		public static bool IsIntegerType(TypeCode typecode)
		{
			switch (typecode)
			{
				case TypeCode.Char: return true;
				case TypeCode.Byte: return true;
				case TypeCode.Int16: return true;
				case TypeCode.UInt16: return true;
				case TypeCode.Int32: return true;
				case TypeCode.UInt32: return true;
				case TypeCode.Int64: return true;
				case TypeCode.UInt64: return true;	
			}
			return false;
		}

		public static bool IsBinaryType(TypeCode typecode)
		{
			switch (typecode)
			{
				case TypeCode.Char: return true;
				case TypeCode.Byte: return true;
				case TypeCode.Boolean: return true;	
			}
			return false;
		}

		/// <summary>
		/// Char belongs to this group as well as to the integer and binary groups.
		/// </summary>
		public static bool IsStringType(TypeCode typecode)
		{
			switch (typecode)
			{
				case TypeCode.Char: return true;
				case TypeCode.String: return true;	
			}
			return false;
		}

		/// <summary>
		/// Searches m_TypeTable in order; Empty and codes outside the table give false.
		/// </summary>
		public static bool IsSupportedType(TypeCode typecode)
		{
			for (int i = 0; i < m_TypeTable.Length; i++)
			{
				if (typecode == m_TypeTable[i].type)
					return true;
			}
			return false;
		}
		#endregion

		#region Global External aid (Special Values)

		/// <summary>
		/// Built from double.NaN, which the constructor converts to float.NaN for Single;
		/// non-floating types give the shared Empty.
		/// </summary>
		public static CVariantValue NaN(TypeCode type)
		{
			switch (type)
			{
				case TypeCode.Single: return new CVariantValue(double.NaN, type);
				case TypeCode.Double: return new CVariantValue(double.NaN, type);
				default:
					return CVariantValue.Empty;
			}		
		}

		public static CVariantValue NegativeInfinity(TypeCode type)
		{
			switch (type)
			{
				case TypeCode.Single: return new CVariantValue(double.NegativeInfinity, type);
				case TypeCode.Double: return new CVariantValue(double.NegativeInfinity, type);
				default:
					return CVariantValue.Empty;
			}		
		}

		public static CVariantValue PositiveInfinity(TypeCode type)
		{
			switch (type)
			{
				case TypeCode.Single: return new CVariantValue(double.PositiveInfinity, type);
				case TypeCode.Double: return new CVariantValue(double.PositiveInfinity, type);
				default:
					return CVariantValue.Empty;
			}		
		}

		/// <summary>
		/// Undefined means NaN here; empty and non-floating values are never undefined.
		/// </summary>
		public static bool IsUndefined(CVariantValue var)
		{
			return CVariantValue.IsNaN(var);
		}

		/// <summary>
		/// var must not be null. Empty and non-floating values give false, and the unboxing cast
		/// follows DataType.
		/// </summary>
		public static bool IsNaN(CVariantValue var)
		{
			if (!var.IsFloating)
				return false;

			if (var.DataType == TypeCode.Double)
				return double.IsNaN((double)var.m_Value);
			else
				return float.IsNaN((float)var.m_Value);
		}

		public static bool IsInfinity(CVariantValue var)
		{
			if (!var.IsFloating)
				return false;

			if (var.DataType == TypeCode.Double)
				return double.IsInfinity((double)var.m_Value);
			else
				return float.IsInfinity((float)var.m_Value);
		}

		public static bool IsNegativeInfinity(CVariantValue var)
		{
			if (!var.IsFloating)
				return false;

			if (var.DataType == TypeCode.Double)
				return double.IsNegativeInfinity((double)var.m_Value);
			else
				return float.IsNegativeInfinity((float)var.m_Value);
		}

		public static bool IsPositiveInfinity(CVariantValue var)
		{
			if (!var.IsFloating)
				return false;

			if (var.DataType == TypeCode.Double)
				return double.IsPositiveInfinity((double)var.m_Value);
			else
				return float.IsPositiveInfinity((float)var.m_Value);
		}

		/// <summary>
		/// Types with no known minimum give Empty; String gives a one-character string.
		/// </summary>
		public static CVariantValue MinValue(TypeCode type)
		{
			object val = MinObjValue(type);

			if (val == null)
				return Empty;
			return new CVariantValue(val, type);
		}

		public static CVariantValue MaxValue(TypeCode type)
		{
			object val = MaxObjValue(type);
			
			if (val == null)
				return Empty;
			return new CVariantValue(val, type);
		}

		#endregion

		#region public Type Casting helper members
		public bool IsEmpty
		{
			get
			{
				return (m_Value == null);
			}
		}

		public bool IsFloating
		{
			get
			{
				if (IsEmpty)
					return false;
				return IsFloatingType(System.Type.GetTypeCode(m_Value.GetType()));
			}
		}

		public bool IsInteger
		{
			get
			{
				if (IsEmpty)
					return false;
				return IsIntegerType(System.Type.GetTypeCode(m_Value.GetType()));
			}
		}

		public bool IsString
		{
			get
			{
				if (IsEmpty)
					return false;
				return (System.Type.GetTypeCode(m_Value.GetType()) == TypeCode.String);
			}
		}

		/// <summary>
		/// Compares against a new value holding the zero of the same type, so Int32 0, "", false
		/// and an empty value all count as null.
		/// </summary>
		public bool IsNull
		{
			get
			{
				return this == new CVariantValue(GetTypeCode(m_Value));
			}
		}

		/// <summary>
		/// False only for a string longer than the precision: with precision 3, "abcd" is invalid
		/// and "abc" is valid. Other types are always valid.
		/// </summary>
		public bool IsValid
		{
			get
			{
				if (!IsString || m_Precision == 0)
					return true;
				return (((string)m_Value).Length <= m_Precision);
			}
		}
		#endregion

		#region public Comparison helper members
		/// <summary>
		/// The interval does the comparing and receives this value first; interval must not be
		/// null.
		/// </summary>
		public eCompare CompareInterval(CVariantValue val, CValueInterval interval)
		{
			return interval.Compare(this, val);
		}

		public eCompare CompareInterval(CVariantValue val)
		{
			return CompareInterval(val, CValueInterval.Empty);
		}

		#endregion

		#region Global Internal Operators
		public void Or(CVariantValue val)
		{
			// Both values must be integers of the same type. They are widened to Int64, combined
			// and converted back, so Byte 5 or Byte 3 gives Byte 7.
			if (!IsInteger || !IsEqualType(this, val))
				return;

			object aVal1 = Convert(m_Value, TypeCode.Int64);
			if (aVal1 == null)
				return;

			// A value that does not fit Int64, such as a UInt64 above long.MaxValue, fails to
			// convert and leaves this value unchanged.
			object aVal2 = Convert(val.m_Value, TypeCode.Int64);
			if (aVal2 == null)
				return;

			long res = (long)aVal1 | (long)aVal2;
			aVal1 = Convert(res, this.DataType);
			if (aVal2 == null)
				return;
			
			m_Value = aVal1;
		}
		#endregion

		#region Global Helper
		public TypeCode DataType
		{
			get
			{
				return GetTypeCode(m_Value);
			}
		}

		public double Precision
		{
			get
			{
				return m_Precision;
			}
			// A negative value is reset to 0.
			set
			{
				if (value < 0)
					m_Precision = 0;
				else
					m_Precision = value;
			}
		}

		/// <summary>
		/// Resets to the zero of the current type; an empty value stays empty, and the precision is
		/// kept.
		/// </summary>
		public void SetNull()
		{
			m_Value = Null(GetTypeCode(m_Value));
		}

		/// <summary>
		/// Converts val into this value's current type through ConvertFrom; an empty receiver takes
		/// val as is.
		/// </summary>
		public eConvertValue SetConvertValue(CVariantValue val, bool notifyLog)
		{
			return ConvertFrom(val, notifyLog);
		}

		public eConvertValue SetConvertValue(CVariantValue val)
		{
			return ConvertFrom(val, true);
		}

		/// <summary>
		/// The object is first wrapped with its own type, so the conversion starts from that type;
		/// a null object gives an empty source and pvFailed.
		/// </summary>
		public eConvertValue SetConvertValue(object objValue)
		{
			CVariantValue val = new CVariantValue(objValue);
			return ConvertFrom(val, false);
		}

		/// <summary>
		/// objValue fixes the target type and is replaced by the result. On failure it keeps its
		/// old content, a null objValue receives this value unchanged, and an empty value always
		/// gives pvFailed.
		/// </summary>
		public eConvertValue GetConvertValue(ref object objValue)
		{
			CVariantValue val = new CVariantValue(objValue);
			eConvertValue res = val.ConvertFrom(this, false);
			objValue = val.m_Value;
			return res;
		}

		public eConvertValue GetConvertValue(ref int nValue)
		{
			// Boxing the int makes Int32 the target, so any result that did not fail is an Int32
			// and the cast holds; a Double 2.6 gives 3 with pvTypeChanged.
			object objValue = nValue;
			eConvertValue res = GetConvertValue(ref objValue);
			if (res != eConvertValue.pvFailed)
				nValue = (int)objValue;
			return res;
		}

		public eConvertValue GetConvertValue(ref long nValue)
		{
			object objValue = nValue;
			eConvertValue res = GetConvertValue(ref objValue);
			if (res != eConvertValue.pvFailed)
				nValue = (long)objValue;
			return res;
		}

		public eConvertValue GetConvertValue(ref double fValue)
		{
			object objValue = fValue;
			eConvertValue res = GetConvertValue(ref objValue);
			if (res != eConvertValue.pvFailed)
				fValue = (double)objValue;
			return res;
		}

		/// <summary>
		/// val is replaced by a new value holding the zero of the type, and keeps that zero on
		/// failure; with type Empty it receives this value unchanged.
		/// </summary>
		public eConvertValue GetConvertValue(TypeCode type, ref CVariantValue val)
		{
			val = new CVariantValue(type);
			return val.ConvertFrom(this, false);
		}

		/// <summary>
		/// No conversion takes place: this succeeds only when objValue is null or of the held
		/// value's type, then hands out the held value. An empty value fails against any non-null
		/// objValue.
		/// </summary>
		public bool GetValue(ref object objValue)
		{
			if (objValue != null && !IsEqualType(m_Value, objValue))
				return false;
			objValue = m_Value;
			return true;
		}

		public bool GetValue(ref bool aValue)
		{
			// The typed overloads box the variable to fix the expected type, so an Int32 value
			// read into a long fails rather than widening.
			object objValue = aValue;
			if (!GetValue(ref objValue))
				return false;
			aValue = (bool)objValue;
			return true;
		}

		public bool GetValue(ref byte aValue)
		{
			object objValue = aValue;
			if (!GetValue(ref objValue))
				return false;
			aValue = (byte)objValue;
			return true;
		}

		public bool GetValue(ref int aValue)
		{
			object objValue = aValue;
			if (!GetValue(ref objValue))
				return false;
			aValue = (int)objValue;
			return true;
		}

		public bool GetValue(ref long aValue)
		{
			object objValue = aValue;
			if (!GetValue(ref objValue))
				return false;
			aValue = (long)objValue;
			return true;
		}

		public bool GetValue(ref float aValue)
		{
			object objValue = aValue;
			if (!GetValue(ref objValue))
				return false;
			aValue = (float)objValue;
			return true;
		}

		public bool GetValue(ref double aValue)
		{
			object objValue = aValue;
			if (!GetValue(ref objValue))
				return false;
			aValue = (double)objValue;
			return true;
		}

		public bool GetValue(ref string aValue)
		{
			// A null string would accept any type, and the string cast could then throw, so it is
			// replaced by "" to require String.
			object objValue = aValue ?? string.Empty;
			if (!GetValue(ref objValue))
				return false;
			aValue = (string)objValue;
			return true;
		}

		public bool SetValue(object objValue)
		{
			// Replaces the value only with one of the same type, so an empty value can only be set
			// to null and the type never changes here.
			if (!IsEqualType(m_Value, objValue))
				return false;
			m_Value = objValue;
			return true;
		}

		/// <summary>
		/// Reads the bit at the offset and returns 1 or 0 in the requested type, or in this value's
		/// type when type is Empty. Offset 0 is the lowest bit; offsets at or above the width of the
		/// type always give 0. For example, Byte 5 at offset 2 gives 1.
		/// </summary>
		public CVariantValue PleaseABit(short offset, TypeCode type)
		{
			// The type is resolved before the integer check, so a non-integer value yields 0 in
			// its own type, and an empty value with type Empty yields empty.
			if (type == TypeCode.Empty)
				type = GetTypeCode(m_Value);

			if (!IsInteger)
				return new CVariantValue(0, type);

			object objValue = Convert(m_Value, TypeCode.UInt64);
			if (objValue == null)
				return new CVariantValue(0, type);

			ulong ul = (ulong)objValue;

			short nCount = 0;
			switch (GetTypeCode(m_Value))
			{
				case TypeCode.Char:
				case TypeCode.Byte: nCount = 8; break;
				case TypeCode.Int16:
				case TypeCode.UInt16: nCount = 16; break;
				case TypeCode.Int32:
				case TypeCode.UInt32: nCount = 32; break;
				case TypeCode.Int64:
				case TypeCode.UInt64: nCount = 64; break;
			}

			bool isSet = false;
			if (offset >= 0 && offset < nCount)
			{
				// The shift runs on ulong with offset below 64, so the mask is one bit: Int16 6 at
				// offset 1 masks with 2, and 6 & 2 = 2 gives 1.
				ulong offsetVal = (ulong)1 << offset;
				isSet = ((offsetVal & ul) == offsetVal);
			}
			return new CVariantValue(isSet ? 1 : 0, type);
		}

		public CVariantValue PleaseABit(short offset)
		{
			return PleaseABit(offset, TypeCode.Empty);
		}

		public string GetTypeString()
		{
			if (IsEmpty)
				return TypeCode.Empty.ToString();
			return GetTypeCode(m_Value).ToString();
		}

		#endregion

		#region Type string conversion
		/// <summary>
		/// Classifies text by shape only: String when it is not a number, Int32 for an integer,
		/// Double for a decimal or exponent form. Magnitude is not checked, so "99999999999" is
		/// still Int32. decChar receives the decimal separator when one is found, and hasDigChar is
		/// set when more than one separator appears, grouping included.
		/// </summary>
		public static TypeCode TypeToParse(string szValue, ref char decChar, ref bool hasDigChar)
		{
			decChar = (char)0;
			hasDigChar = false;
			// Only exactly "" returns here; whitespace-only text trims to nothing and is rejected
			// later for having no digits.
			if (szValue == string.Empty)
				return TypeCode.String;

			char[] szChars = szValue.Trim().ToCharArray();

			// A single character is an integer only when it is a digit; a lone sign or separator
			// is String.
			if (szChars.Length == 1)
			{
				if (!char.IsDigit(szChars[0]))
					return TypeCode.String;
				return TypeCode.Int32;
			}

			char firstSepChar = (char)0;
			int minPos = -1;
			int lastDecPos = -1;
			int neighbLength = 0;
			int digLength = 0;
			bool hasDoublePoint = false;
			bool hasSign = false;

			for (int i = 0; i < szChars.Length; i++)
			{
				char curChar = szChars[i];
				bool bIsDig = Char.IsDigit(curChar);
				bool bIsDoublePoint = (curChar == '.' || curChar == ',');

				if (!bIsDig && !bIsDoublePoint)
				{
					// A sign is allowed only as the first character.
					if (i == 0 && (curChar == '-' || curChar == '+'))
					{
						hasSign = true;
						continue;
					}

					if (curChar == 'E' || curChar == 'e')
					{
						// An exponent needs at most one separator and exactly one digit before the
						// separator or the E, not counting a sign, so "1.5E3" and "-1E5" pass
						// while "12E3" is String.
						if (neighbLength <= 1)
						{
							int minIndex = minPos;
							if (minIndex == -1)
								minIndex = i;
							if (hasSign)
								minIndex--;

							if (minIndex != 1)
								return TypeCode.String;

							if (i + 1 >= szChars.Length)
								return TypeCode.String;

							// After E comes a digit, or a sign followed by at least one more
							// character; every later character must be a digit.
							curChar = szChars[(i + 1)];
							if (!char.IsDigit(curChar))
							{
								if (curChar != '-' && curChar != '+')
									return TypeCode.String;
								if ((i + 2) >= szChars.Length)
									return TypeCode.String;
							}

							for (int j = i + 2; j < szChars.Length; j++)
							{
								if (!char.IsDigit(szChars[j]))
									return TypeCode.String;
							}
							return TypeCode.Double;
						}
					}
					// Any other non-digit, or an E after two or more separators, makes the text
					// String.
					return TypeCode.String;
				}

				if (bIsDoublePoint)
				{
					// Once the decimal mark is known, any further separator is refused.
					if (hasDoublePoint)
						return TypeCode.String;

					if (lastDecPos == -1)
					{
						firstSepChar = curChar;
						minPos = i;
						lastDecPos = i;
					}
					else
					{
						if (curChar == firstSepChar)
						{
							// Separators must be exactly four positions apart, three digits
							// between. The same character continues grouping, while a different
							// one is the decimal mark that ends the groups, so "1,234.5" passes
							// with '.' as decimal and "12,34,5" fails.
							if (i - lastDecPos != 4)
								return TypeCode.String;
						}
						else
						{
							if (i - lastDecPos != 4)
								return TypeCode.String;
							hasDoublePoint = true;
						}
						lastDecPos = i;
					}
					neighbLength++;
					continue;
				}
				digLength++;
				continue;
			}
			// Text with no digit at all, as in "+.", is String.
			if (digLength == 0)
				return TypeCode.String;

			if (!hasDoublePoint && neighbLength > 0)
			{
				if (neighbLength > 1)
				{
					// Only grouping separators were seen, so the last must be followed by exactly
					// three digits: "1,234,567" is Int32 and "1,234,56" is String.
					if (szChars.Length - lastDecPos != 4)
						return TypeCode.String;
				}
				else if (neighbLength == 1)
				{
					// A single separator is taken as the decimal mark, so "1,234" is Double with
					// ',' as decChar.
					hasDoublePoint = true;
				}
			}

			hasDigChar = (neighbLength > 1);
			if (hasDoublePoint)
				decChar = szChars[lastDecPos];
			if (!hasDoublePoint)
				return TypeCode.Int32;

			return TypeCode.Double;
		}

		public static TypeCode TypeToParse(string szValue)
		{
			char decChar = (char)0;
			bool hasDigChar = false;
			return TypeToParse(szValue, ref decChar, ref hasDigChar);
		}

		public static CVariantValue Parse(string szValue, TypeCode type)
		{
			// Blank text for a non-string type gives the type's zero, and text that fails to
			// convert gives an empty value rather than an exception. "  2,5 " as Double trims to
			// "2,5", passes the shape check, becomes "2.5" in ConvertCulture and parses to 2.5.
			// For String, blank text stays "", because same-type text is returned before the empty
			// check.
			szValue = szValue.Trim();
			if (type != TypeCode.String && szValue == string.Empty)
				return new CVariantValue(Convert(0L, type));
			return new CVariantValue(Convert(szValue, type));
		}

		public static CVariantValue TryParse(string szValue, TypeCode type)
		{
			szValue = szValue.Trim();
			if (type != TypeCode.String && szValue == string.Empty)
				return new CVariantValue( Convert(0L, type, true));
			return new CVariantValue(Convert(szValue, type, true));
		}

		public string ToPrecisionString()
		{
			// Rounds or truncates a copy by the precision and formats it with the captured
			// culture; the stored value is unchanged.
			return RoundPrecision(this).ToString();
		}
		
		/// <summary>
		/// Also assigned in the static constructor; read only by the parameterless ToString.
		/// </summary>
		protected static CultureInfo m_Culture = CultureInfo.CurrentCulture;
		public string ToString(CultureInfo culture)
		{
			// An empty value gives cEmptyString. Floats are formatted in the given culture with
			// the IEEE tokens while IsStronglyIEEE holds, and other types ignore the culture.
			if (IsEmpty)
				return cEmptyString;
			return CVariantValue.ToString(m_Value, culture);
		}

		public override string ToString()
		{
			// Uses the culture captured at type initialisation, so 2.5 may come out as "2,5";
			// ConvertCulture reads either form back.
			return ToString(CVariantValue.m_Culture);
		}

		public string ToString(string format)
		{
			// The format applies only to Single and Double, in the current culture and without the
			// IEEE tokens; other types ignore it, and a bad format string gives cEmptyString.
			if (IsEmpty)
				return cEmptyString;

			try
			{
				if (DataType ==TypeCode.Double)
				{
					double val = (double)m_Value;
					return val.ToString(format);
				}
				else if (DataType == TypeCode.Single)
				{
					float val = (float)m_Value;
					return val.ToString(format);
				}
				return m_Value.ToString();
			}
			catch (Exception exc)
			{
				return cEmptyString;
			}
		}

		public string ToAnsiString()
		{
			// Invariant culture, so floats always use '.' as the decimal mark.
			return ToString(CultureInfo.InvariantCulture);
		}

		public static string TypeToString(TypeCode type)
		{
			return type.ToString();
		}

		public static TypeCode StringToType(string type)
		{
			// Needs an exact, case-sensitive match on the names TypeToString produces; unknown
			// names give Empty.
			for (int i = 0; i < m_TypeTable.Length; i++)
			{
				if (m_TypeTable[i].name == type)
					return m_TypeTable[i].type;
			}
			return TypeCode.Empty;
		}

		#endregion
	}
}
