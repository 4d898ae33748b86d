/*
 * A COM-hidden enum listing bracket, double-quote and single-quote identifier styles.
 */
namespace BelriBex.Common.Utilities
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public enum IdentifierType
    {
        identifierBracket,
        identifierQuote,
        identifierSingleQuote
    }
}
