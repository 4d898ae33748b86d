// The ClientCommon constants, missing from the tree, written from their users in 016
// (FlysheetPatterns.vb, which imports ClientCommon): the characters of the stored folder/pattern
// lists ("folder\pattern|folder\pattern|").
public static class ClientCommon
{
    /// <summary>Removed from a "folder\pattern" text before it is split.</summary>
    public const char FoptWildcardChar = '*';

    /// <summary>Between the folder and the file pattern.</summary>
    public const char FoptSlashChar = '\\';

    /// <summary>After each folder/pattern entry of a list.</summary>
    public const char FoptVertBarChar = '|';

    /// <summary>Between the patterns of a pattern-only list.</summary>
    public const char FoptSemiColonChar = ';';
}
