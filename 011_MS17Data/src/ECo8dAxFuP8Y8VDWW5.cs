// Stand-in for the obfuscator's string decoder that dbSchema.cs calls for every literal. The real
// class and its encoded data are not in the tree. This one decodes NOTHING: every call returns an
// empty string, whatever the index. So the jobs of dbSchema that need those strings do not work:
// GetBands (throws on its second, equal, key), GetTables (no band name matches: always empty),
// GetColumns (empty column and type names: fails once the schema is read), CustomTableNames
// (two empty names) and DummyParms (empty pattern: the query is left as it is).
namespace MS17Data
{
    internal static class ECo8dAxFuP8Y8VDWW5
    {
        internal static class b
        {
            internal static string Ygi2Fh0hm(int index)
            {
                return string.Empty;
            }
        }
    }
}
