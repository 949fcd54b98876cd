using System;
using System.Globalization;
using LANTAVIA.Libraries.Core;
using Xunit;
using eCompare = LANTAVIA.Libraries.Core.CVariantValue.eCompare;
using eConvertValue = LANTAVIA.Libraries.Core.CVariantValue.eConvertValue;

namespace CoreLibraries.Tests
{
	public class CVariantValueTests
	{
		// Build, parse, convert, compare, format and bit-test typed values.
		[Fact]
		public void VariantValues_ParseConvertCompareFormat()
		{
			// In "1.234,5" the dot comes before the comma, so the comma is taken as the decimal
			// mark and the dot as grouping. ToAnsiString then writes 1234.5 back with a dot.
			CVariantValue measured = CVariantValue.Parse("1.234,5", TypeCode.Double);
			Assert.Equal(TypeCode.Double, measured.DataType);
			Assert.Equal("1234.5", measured.ToAnsiString());

			int nValue = 0;
			// Reading the Double into an int reports pvTypeChanged rather than pvSucceeded. The
			// value 1234.5 lands as 1234, not 1235.
			Assert.Equal(eConvertValue.pvTypeChanged, measured.GetConvertValue(ref nValue));
			Assert.Equal(1234, nValue);

			CVariantValue limit = new CVariantValue(1234.0, TypeCode.Double);
			// Here 1234.5 is compared with 1234.0, a difference of 0.5. With no interval,
			// CompareInterval agrees with Compare and gives pvGreater. With an interval of 0.5, a
			// difference equal to the interval counts as pvEpsilon.
			Assert.Equal(eCompare.pvGreater, CVariantValue.Compare(measured, limit));
			Assert.Equal(eCompare.pvGreater, measured.CompareInterval(limit));
			Assert.Equal(eCompare.pvEpsilon, measured.CompareInterval(limit, new CValueInterval(0.5)));

			// Five is binary 101, so bit 2 is 1, and the result keeps the source's Byte type.
			Assert.Equal(new CVariantValue(1, TypeCode.Byte), new CVariantValue(5, TypeCode.Byte).PleaseABit(2));
		}

		// Conversions keep the value when the target cannot hold it and report a type change.
		[Fact]
		public void Conversions_FailWithoutChangingTheValue()
		{
			// The Byte value 7 refuses Int32 300, which is above Byte's 255, and refuses the
			// non-numeric "abc"; in both cases it keeps 7. The text "12" converts with
			// pvTypeChanged because its source is a String. A boxed byte already matches the type,
			// so it gives pvSucceeded.
			CVariantValue target = new CVariantValue(7, TypeCode.Byte);
			Assert.Equal(eConvertValue.pvFailed, target.SetConvertValue(new CVariantValue(300, TypeCode.Int32)));
			Assert.Equal(eConvertValue.pvFailed, target.SetConvertValue(new CVariantValue("abc", TypeCode.String)));
			Assert.Equal("7", target.ToAnsiString());
			Assert.Equal(eConvertValue.pvTypeChanged, target.SetConvertValue(new CVariantValue("12", TypeCode.String)));
			Assert.Equal(new CVariantValue(12, TypeCode.Byte), target);
			Assert.Equal(eConvertValue.pvSucceeded, target.SetConvertValue((object)(byte)13));
			// a null string asks for a string, which a number is not
			string text = null;
			Assert.False(target.GetValue(ref text));

			// An Empty-typed value takes on the type of what it is given, and the result is
			// pvSucceeded, not pvTypeChanged.
			CVariantValue empty = new CVariantValue(TypeCode.Empty);
			Assert.Equal(eConvertValue.pvSucceeded, empty.SetConvertValue(new CVariantValue(2.5, TypeCode.Double)));
			Assert.Equal(TypeCode.Double, empty.DataType);

			// Non-numeric text and cEmptyString both give an empty Int32 value. Whereas
			// string.Empty, and whitespace-only text through Parse, give the number zero.
			Assert.True(new CVariantValue("abc", TypeCode.Int32).IsEmpty);
			Assert.True(new CVariantValue(CVariantValue.cEmptyString, TypeCode.Int32).IsEmpty);
			Assert.Equal(new CVariantValue(0, TypeCode.Int32), new CVariantValue(string.Empty, TypeCode.Int32));
			Assert.Equal(new CVariantValue(0, TypeCode.Int32), CVariantValue.Parse("  ", TypeCode.Int32));
			Assert.Equal(CVariantValue.cEmptyString, new CVariantValue(TypeCode.Empty).ToString());
		}

		// Text is classed as Int32, Double or String by its separators and exponent.
		[Fact]
		public void TypeToParse_ClassesTextBySeparators()
		{
			// The ref overload writes the decimal mark it found into decChar, or 0 if there is
			// none, and sets hasDigChar when a grouping mark was seen. Both are reset on each
			// call, as the false at the third call shows. In "1.234.567" both dots sit before
			// three-digit groups, so both are grouping and the text is an Int32. In "1,5" the lone
			// comma before one digit is decimal.
			char decChar = (char)0;
			bool hasDigChar = false;
			Assert.Equal(TypeCode.Int32, CVariantValue.TypeToParse("1.234.567", ref decChar, ref hasDigChar));
			Assert.True(hasDigChar);
			Assert.Equal((char)0, decChar);
			Assert.Equal(TypeCode.Double, CVariantValue.TypeToParse("1.234,5", ref decChar, ref hasDigChar));
			Assert.Equal(',', decChar);
			Assert.Equal(TypeCode.Double, CVariantValue.TypeToParse("1,5", ref decChar, ref hasDigChar));
			Assert.False(hasDigChar);

			foreach (string szValue in new[] { "7", "-42", "+3" })
				Assert.Equal(TypeCode.Int32, CVariantValue.TypeToParse(szValue));
			// The exponent forms here carry a decimal mark, a sign or a single digit before E.
			foreach (string szValue in new[] { "1.5E3", "-2e-4", "3E5" })
				Assert.Equal(TypeCode.Double, CVariantValue.TypeToParse(szValue));
			// These are near-misses that stay String: a lone sign or dot, "12E3" (unlike "3E5"),
			// an exponent with no digits, groups of the wrong length such as "1.23.456" and
			// "1.234.56", and the mixed "1.2,3".
			foreach (string szValue in new[] { "", "-", ".", "abc", "12E3", "1.5E", "1.23.456", "1.234.56", "1.2,3" })
				Assert.Equal(TypeCode.String, CVariantValue.TypeToParse(szValue));
		}

		// Either mark may be the decimal one; formatting follows the culture asked for.
		[Fact]
		public void Culture_DecimalAndGroupingMarks()
		{
			// Whatever the current culture, a comma before a single trailing digit is decimal.
			// Commas ahead of a dot are grouping, and so are commas that only split three-digit
			// groups, as in "1,234,567".
			Assert.Equal(1.5, ToDouble(CVariantValue.Parse("1,5", TypeCode.Double)));
			Assert.Equal(1234.5, ToDouble(CVariantValue.Parse("1,234.5", TypeCode.Double)));
			Assert.Equal(1234567.8, ToDouble(CVariantValue.Parse("1,234,567.8", TypeCode.Double)));
			Assert.Equal(1234567.0, ToDouble(CVariantValue.Parse("1,234,567", TypeCode.Double)));

			CVariantValue val = new CVariantValue(1.5, TypeCode.Double);
			// ToString follows the culture it is given, so de-DE writes a comma. ToAnsiString
			// always uses the dot.
			Assert.Equal("1,5", val.ToString(CultureInfo.GetCultureInfo("de-DE")));
			Assert.Equal("1.5", val.ToAnsiString());
		}

		// Values of different types never match; strings and numeric text order as documented.
		[Fact]
		public void Comparisons_AcrossTypes()
		{
			// Both values hold 1 but in different types, so == is false and Compare reports
			// pvDiffTypes even when an interval is given. Min of such a pair is an empty value.
			// Max of two Int32 values returns the very instance passed in, which is what
			// Assert.Same checks.
			CVariantValue int32 = new CVariantValue(1, TypeCode.Int32);
			CVariantValue int64 = new CVariantValue(1, TypeCode.Int64);
			Assert.False(int32 == int64);
			Assert.Equal(eCompare.pvDiffTypes, CVariantValue.Compare(int32, int64));
			Assert.Equal(eCompare.pvDiffTypes, int32.CompareInterval(int64, new CValueInterval(1.0)));
			Assert.True(CVariantValue.Min(int32, int64).IsEmpty);
			Assert.Same(int32, CVariantValue.Max(int32, new CVariantValue(0, TypeCode.Int32)));
			// Int16 values compare as signed numbers, so -3 is less than 2.
			Assert.Equal(eCompare.pvLess, CVariantValue.Compare(new CVariantValue(-3, TypeCode.Int16), new CVariantValue(2, TypeCode.Int16)));
			// Even unset values keep their type, so a value-less Double is not == an Empty.
			Assert.False(new CVariantValue(TypeCode.Double) == new CVariantValue(TypeCode.Empty));
			// IsNull holds for a stored zero.
			Assert.True(new CVariantValue(0, TypeCode.Int16).IsNull);
			// a null reference is neither equal nor ordered
			Assert.True(int32 != null);
			Assert.False(int32 < null || int32 >= null || null > int32 || null <= int32);

			// The lexical compare goes character by character, so "10" sorts before "9" because
			// '1' precedes '9'. When one string starts with the other, the longer one is greater.
			// The NoCase form ignores letter case. CompareGenericString instead puts "10" after
			// "9". CompareNumericString accepts either decimal mark, so 10 > 9,5 and 1.5 equals
			// 1,5; if either side is not a number, it gives pvNonCompare.
			Assert.Equal(eCompare.pvLess, CVariantValue.CompareLexicoString("10", "9"));
			Assert.Equal(eCompare.pvGreater, CVariantValue.CompareLexicoString("abc", "ab"));
			Assert.Equal(eCompare.pvEqual, CVariantValue.CompareLexicoNoCaseString("AbC", "aBc"));
			Assert.Equal(eCompare.pvGreater, CVariantValue.CompareGenericString("10", "9"));
			Assert.Equal(eCompare.pvGreater, CVariantValue.CompareNumericString("10", "9,5"));
			Assert.Equal(eCompare.pvEqual, CVariantValue.CompareNumericString("1.5", "1,5"));
			Assert.Equal(eCompare.pvNonCompare, CVariantValue.CompareNumericString("abc", "xyz"));
			Assert.Equal(eCompare.pvNonCompare, CVariantValue.CompareNumericString("abc", "1"));

			// With an interval of 0.1, Single 2.0 against 2.05 falls within it (pvEpsilon), while
			// 2.5 is beyond it and gives pvLess. Strings ignore the interval and report plain
			// pvEqual.
			CValueInterval interval = new CValueInterval(0.1);
			CVariantValue val = new CVariantValue(2.0, TypeCode.Single);
			Assert.Equal(eCompare.pvEpsilon, val.CompareInterval(new CVariantValue(2.05, TypeCode.Single), interval));
			Assert.Equal(eCompare.pvLess, val.CompareInterval(new CVariantValue(2.5, TypeCode.Single), interval));
			Assert.Equal(eCompare.pvEqual, new CVariantValue("a", TypeCode.String).CompareInterval(new CVariantValue("a", TypeCode.String), interval));
		}

		// Bits count from 0 within the width of the stored type; the result takes the type asked for.
		[Fact]
		public void PleaseABit_ReadsOneBit()
		{
			// Five is binary 101, so bit 0 is 1 and bit 1 is 0. The optional second argument sets
			// the result's type.
			CVariantValue val = new CVariantValue(5, TypeCode.Byte);
			Assert.Equal(new CVariantValue(1, TypeCode.Byte), val.PleaseABit(0));
			Assert.Equal(new CVariantValue(0, TypeCode.Byte), val.PleaseABit(1));
			Assert.Equal(new CVariantValue(1, TypeCode.Int32), val.PleaseABit(2, TypeCode.Int32));
			Assert.Equal(new CVariantValue(0, TypeCode.Int64), new CVariantValue(long.MinValue, TypeCode.Int64).PleaseABit(63));
			// 0x10000 has only bit 16 set, and the result is handed back as UInt16.
			Assert.Equal(new CVariantValue(1, TypeCode.UInt16), new CVariantValue(0x10000, TypeCode.UInt32).PleaseABit(16, TypeCode.UInt16));
			// Bit 8 lies past the eight bits (0 to 7) of a Byte, so it reads 0 even though every
			// bit is set.
			Assert.Equal(new CVariantValue(0, TypeCode.Byte), new CVariantValue(0xFF, TypeCode.Byte).PleaseABit(8));
			Assert.Equal(new CVariantValue(0, TypeCode.Int32), new CVariantValue(1.0, TypeCode.Double).PleaseABit(0, TypeCode.Int32));
		}

		// String precision is a length; floating precision is a step; no precision keeps the value.
		[Fact]
		public void Precision_RoundsStringsAndFloats()
		{
			// For a String, a precision of 3 cuts ToPrecisionString to three characters, and the
			// value then reports IsValid false.
			CVariantValue text = new CVariantValue("abcdef", TypeCode.String);
			text.Precision = 3;
			Assert.Equal("abc", text.ToPrecisionString());
			Assert.False(text.IsValid);

			// With no precision, 2.3 prints as is. A precision of 0.5 rounds to the nearest step:
			// 2.3 / 0.5 = 4.6, which becomes 5 steps, so 2.5. Single behaves the same way.
			CVariantValue val = new CVariantValue(2.3, TypeCode.Double);
			Assert.Equal("2.3", val.ToPrecisionString());
			val.Precision = 0.5;
			Assert.Equal("2.5", val.ToPrecisionString());

			CVariantValue single = new CVariantValue(2.3, TypeCode.Single);
			single.Precision = 0.5;
			Assert.Equal("2.5", single.ToPrecisionString());

			// A negative precision is stored as 0, and the full string comes back.
			text.Precision = -1;
			Assert.Equal(0, text.Precision);
			Assert.Equal("abcdef", text.ToPrecisionString());
		}

		// Infinity and NaN have their XML spellings; the limits of a type make exact round trips.
		[Fact]
		public void SpecialValues_ParseAndFormat()
		{
			// Floating types accept the spellings INF, -INF and NaN, but not .NET's "Infinity",
			// which gives an empty value. Integer types have no infinity, so INF gives an empty
			// Int32.
			Assert.True(CVariantValue.IsPositiveInfinity(CVariantValue.Parse("INF", TypeCode.Double)));
			Assert.True(CVariantValue.IsNegativeInfinity(CVariantValue.Parse("-INF", TypeCode.Single)));
			Assert.True(CVariantValue.Parse("Infinity", TypeCode.Double).IsEmpty);
			Assert.True(CVariantValue.IsNaN(CVariantValue.Parse("NaN", TypeCode.Single)));
			Assert.True(CVariantValue.Parse("INF", TypeCode.Int32).IsEmpty);

			// Formatting writes the same spellings back. Two NaN values are == here, unlike
			// double.NaN with itself. NaN for Int32 is empty.
			Assert.Equal("-INF", CVariantValue.NegativeInfinity(TypeCode.Double).ToAnsiString());
			Assert.Equal("NaN", CVariantValue.NaN(TypeCode.Single).ToAnsiString());
			Assert.True(CVariantValue.NaN(TypeCode.Double) == CVariantValue.NaN(TypeCode.Double));
			Assert.True(CVariantValue.NaN(TypeCode.Int32).IsEmpty);

			// For each of the four types, the maximum and minimum go through ToAnsiString and
			// Parse and come back equal. So the formatted text holds enough digits to restore the
			// exact limit.
			foreach (TypeCode type in new[] { TypeCode.Double, TypeCode.Single, TypeCode.Int64, TypeCode.UInt64 })
			{
				Assert.Equal(CVariantValue.MaxValue(type), CVariantValue.Parse(CVariantValue.MaxValue(type).ToAnsiString(), type));
				Assert.Equal(CVariantValue.MinValue(type), CVariantValue.Parse(CVariantValue.MinValue(type).ToAnsiString(), type));
			}
		}

		/// <summary>
		/// The result code is ignored. Starting from NaN means that if GetConvertValue leaves
		/// fValue unwritten, the asserts see NaN and fail.
		/// </summary>
		private static double ToDouble(CVariantValue val)
		{
			double fValue = double.NaN;
			val.GetConvertValue(ref fValue);
			return fValue;
		}
	}
}
