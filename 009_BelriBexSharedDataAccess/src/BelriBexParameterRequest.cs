using System.Data;

namespace BelriBex.Shared.DataAccess
{
	/// <summary>
	/// What a data layer needs to build a provider parameter: direction, provider-neutral type,
	/// name and value.
	/// </summary>
	public class BelriBexParameterRequest
	{
		public BelriBexParameterRequest(ParameterDirection direction, BelriBexDbType dbType, string parameterName, object value)
		{
			Direction = direction;
			DbType = dbType;
			ParameterName = parameterName;
			Value = value;
		}

		public ParameterDirection Direction { get; set; }
		public BelriBexDbType DbType { get; set; }
		public string ParameterName { get; set; }
		public object Value { get; set; }
	}
}
