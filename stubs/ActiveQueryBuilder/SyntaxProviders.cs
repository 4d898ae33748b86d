// Stand-ins for ActiveQueryBuilder's syntax providers: each picks the ScriptDom parser that
// QueryBuilder reads its query with. Written for this program from its callers.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace ActiveDatabaseSoftware.ActiveQueryBuilder
{
    public abstract class BaseSyntaxProvider
    {
        internal abstract TSqlParser CreateParser();
    }

    /// <summary>ANSI SQL-92: the oldest T-SQL grammar, with "double quoted" identifiers.</summary>
    public class SQL92SyntaxProvider : BaseSyntaxProvider
    {
        internal override TSqlParser CreateParser()
        {
            return new TSql80Parser(true);
        }
    }

    /// <summary>Microsoft SQL Server's T-SQL.</summary>
    public class MSSQLSyntaxProvider : BaseSyntaxProvider
    {
        internal override TSqlParser CreateParser()
        {
            return new TSql160Parser(true);
        }
    }
}
