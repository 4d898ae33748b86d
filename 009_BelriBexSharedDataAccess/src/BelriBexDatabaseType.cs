/*
 * Lists which database a connection targets; SharedDb and PracticeDb are aliases carrying the same
 * values as the Pomis members.
 */
namespace BelriBex.Shared.DataAccess
{
	public enum BelriBexDatabaseType
	{
		NonPomisDatabase,
		SharedPomisDatabase,
		PracticePomisDatabase,
		SharedDb = SharedPomisDatabase,
		PracticeDb = PracticePomisDatabase
	}
}
