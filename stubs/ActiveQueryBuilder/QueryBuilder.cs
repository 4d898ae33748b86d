// Stand-in for ActiveQueryBuilder's QueryBuilder: parses a SELECT (SyncSQL) with the syntax
// provider's parser and lists its output columns (QueryStatistics.OutputColumns), expanding "*"
// from the metadata that RefreshMetadata reads. Written for this program from its callers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace ActiveDatabaseSoftware.ActiveQueryBuilder
{
    public class QueryBuilder : IDisposable
    {
        private Dictionary<string, List<string>> _columns = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
        private string _sql = "";

        public OLEDBMetadataProvider MetadataProvider { get; set; }
        public BaseSyntaxProvider SyntaxProvider { get; set; }
        public QueryStatistics QueryStatistics { get; private set; }

        /// <summary>Reads the tables and columns of the provider's database.</summary>
        public void RefreshMetadata()
        {
            _columns = MetadataProvider.LoadColumns();
        }

        /// <summary>Setting it parses the query; a query that does not parse throws.</summary>
        public string SyncSQL
        {
            get { return _sql; }
            set
            {
                QueryStatistics = new QueryStatistics(ListOutputColumns(value));
                _sql = value;
            }
        }

        public void Dispose()
        {
        }

        private List<OutputColumn> ListOutputColumns(string sql)
        {
            IList<ParseError> errors;
            var script = (TSqlScript)SyntaxProvider.CreateParser().Parse(new StringReader(sql), out errors);
            if (errors.Count > 0)
                throw new InvalidOperationException(string.Format("Line {0}, column {1}: {2}", errors[0].Line, errors[0].Column, errors[0].Message));
            var select = script.Batches.SelectMany(b => b.Statements).FirstOrDefault() as SelectStatement;
            if (select == null)
                throw new InvalidOperationException("The query is not a SELECT statement.");

            // The columns of a UNION are those of its first query.
            QueryExpression expression = select.QueryExpression;
            while (!(expression is QuerySpecification))
            {
                var binary = expression as BinaryQueryExpression;
                expression = binary != null ? binary.FirstQueryExpression : ((QueryParenthesisExpression)expression).QueryExpression;
            }
            var query = (QuerySpecification)expression;

            var result = new List<OutputColumn>();
            foreach (SelectElement element in query.SelectElements)
            {
                var scalar = element as SelectScalarExpression;
                var star = element as SelectStarExpression;
                if (scalar != null)
                    result.Add(new OutputColumn(Text(scalar.Expression)));
                else if (star != null)
                    result.AddRange(ExpandStar(star, query.FromClause));
            }
            return result;
        }

        // "*" or "t.*" becomes one column per column of the tables it covers, as "[t].[column]".
        // Without metadata for one of those tables it stays one column, as written.
        private List<OutputColumn> ExpandStar(SelectStarExpression star, FromClause from)
        {
            string qualifier = star.Qualifier == null ? null : star.Qualifier.Identifiers.Last().Value;
            var expanded = new List<OutputColumn>();
            var tables = new List<NamedTableReference>();
            if (from != null)
                foreach (TableReference reference in from.TableReferences)
                    CollectTables(reference, tables);
            foreach (NamedTableReference table in tables)
            {
                string name = table.SchemaObject.BaseIdentifier.Value;
                string label = table.Alias != null ? table.Alias.Value : name;
                if (qualifier != null && !string.Equals(qualifier, label, StringComparison.OrdinalIgnoreCase))
                    continue;
                List<string> columns;
                if (!_columns.TryGetValue(name, out columns))
                    return new List<OutputColumn> { new OutputColumn(Text(star)) };
                expanded.AddRange(columns.Select(c => new OutputColumn("[" + label + "].[" + c + "]")));
            }
            return expanded.Count > 0 ? expanded : new List<OutputColumn> { new OutputColumn(Text(star)) };
        }

        private static void CollectTables(TableReference reference, List<NamedTableReference> tables)
        {
            var join = reference as JoinTableReference;
            var parenthesis = reference as JoinParenthesisTableReference;
            if (reference is NamedTableReference)
                tables.Add((NamedTableReference)reference);
            else if (join != null)
            {
                CollectTables(join.FirstTableReference, tables);
                CollectTables(join.SecondTableReference, tables);
            }
            else if (parenthesis != null)
                CollectTables(parenthesis.Join, tables);
        }

        private static string Text(TSqlFragment fragment)
        {
            var tokens = fragment.ScriptTokenStream;
            return string.Concat(Enumerable.Range(fragment.FirstTokenIndex, fragment.LastTokenIndex - fragment.FirstTokenIndex + 1).Select(i => tokens[i].Text));
        }
    }

    /// <summary>What the last parsed query returns.</summary>
    public class QueryStatistics
    {
        private readonly List<OutputColumn> _outputColumns;

        internal QueryStatistics(List<OutputColumn> outputColumns)
        {
            _outputColumns = outputColumns;
        }

        /// <summary>The query's output columns, in select-list order.</summary>
        public IList<OutputColumn> OutputColumns { get { return _outputColumns; } }
    }

    public class OutputColumn
    {
        private readonly string _expression;

        internal OutputColumn(string expression)
        {
            _expression = expression;
        }

        /// <summary>The column's expression as the query writes it, without its alias.</summary>
        public string Expression { get { return _expression; } }
    }
}
