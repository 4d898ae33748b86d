/*
 * Back-end kinds; None makes DataAccessTasks helpers skip creating a data layer.
 */
namespace BelriBex.Shared.DataAccess
{
	public enum DatabaseProvider
	{
		None,
		SqlServer,
		Advantage,
		Pervasive,
		Unknown,
		Firebird
	}
}
