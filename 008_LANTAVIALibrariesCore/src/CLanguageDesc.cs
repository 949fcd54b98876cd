namespace LANTAVIA.Libraries.Core
{
	/// <summary>
	/// Describes the language tables of an application: which language is open and the ID and
	/// name of each table for it.
	/// </summary>
	public abstract class CLanguageDesc
	{
		public abstract void Close();
		public abstract bool Open(string languageId);

		public abstract string DefaultLanguageId { get; }
		public abstract string LanguageId { get; }
		public abstract int TableCount { get; }

		public abstract string GetTableId(int index);
		public abstract string GetTableName(int index);
	}
}
