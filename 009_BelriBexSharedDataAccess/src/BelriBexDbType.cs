/*
 * Lists provider-neutral data types; CPString, CPInt and CPDateTime are aliases equal to String,
 * Int32 and DateTime.
 */
namespace BelriBex.Shared.DataAccess
{
	public enum BelriBexDbType
	{
		AnsiString,
		AnsiStringFixedLength,
		Binary,
		Byte,
		Boolean,
		Currency,
		Date,
        DateTime,
        DateTime2,
        DateTimeOffset,
		Decimal,
		Double,
		Guid,
		Int16,
		Int32,
		Int64,
		Object,
		SByte,
		Single,
		String,
		StringFixedLength,
		Text,
		Time,
		UInt16,
		UInt32,
		UInt64,
		VarNumeric,
		Xml,
		CPString = String,
		CPInt = Int32,
		CPDateTime = DateTime
	}
}
