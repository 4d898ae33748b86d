/*
 * Reformats SQL text into indented lines. ParseSQLString calls ParseSQLStringSegment, which
 * repeatedly asks NextToken for the next token and passes that token's source range to
 * FormatOutput. A token is a word, a dotted name, a multi-word keyword, a single symbol or a whole
 * bracket pair. FormatOutput builds a line buffer, and AddLineToString flushes that buffer into
 * the result. Flags in two static tables, one for keywords and one for brackets, decide line
 * breaks and indentation, and a long or heavily bracketed parenthesis or comment pair is laid out
 * recursively as its own indented block.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;

namespace BelriBex.Common.Utilities
{
    [ComVisible(false)]
    public class SQLTextParser
    {
        /// <summary>
        /// States of NextToken's loop. Initial reads the first unit, the LookingFor states try to
        /// grow the token into a dotted name or a multi-word keyword, BracketEndParse completes a
        /// bracket token, and EndParse stops the loop.
        /// </summary>
        enum TokenParseState
        {
            ParseState_Initial,
            ParseState_LookingForExtendedKeyword,
            ParseState_LookingForIdentifierExtension,
            ParseState_LookingForIdentifierSecondHalf,
            ParseState_BracketEndParse,
            ParseState_EndParse
        };

        /// <summary>
        /// Indexes into this array are returned through BracketID, so entry order matters.
        /// NextToken tests the entries from last to first and takes the first opening text that
        /// matches.
        /// </summary>
        static SQLBracketInformation[] BracketArray = new SQLBracketInformation[5];
        /// <summary>
        /// Sized for the 50 entries that InitializeKeywords sets. Each index doubles as the keyword
        /// ID returned in FoundTokenID, so a new keyword needs a larger array as well as a new
        /// entry.
        /// </summary>
        static SQLParseKeyword[] KeywordArray = new SQLParseKeyword[50];
        /// <summary>
        /// Target line width. FormatOutput wraps once a line would pass this width plus two
        /// characters per indent level, and a nestable bracket token longer than this gets its own
        /// block.
        /// </summary>
        static int MaxLineLength = 80;
        static string StartIdentifierTokens = @"_@#";
        static string InnerIdentifierTokens = @"_@#$";

        /// <summary>
        /// Fills both tables. This runs only through the static DataInitializer field, because the
        /// constructor is private.
        /// </summary>
        private SQLTextParser()
        {
            if (DataInitialized == false)
            {
                InitializeKeywords();
                InitializeBrackets();
                DataInitialized = true;
            }
        }

        /// <summary>
        /// After the text, each entry's flags are, in order: UnIndent (write the keyword one level
        /// left), ReturnBefore and ReturnAfter (line break before or after it), ForceBracketBreak
        /// (a bracket pair that contains it becomes a block), IndentAfter and UnIndentAfter (change
        /// the level for later tokens), IndentLine (write it one level right) and
        /// SuppressNextNewLine (cancel the next ReturnBefore or ReturnAfter break).
        /// </summary>
        static void InitializeKeywords()
        {
            for (long x = (KeywordArray.Length - 1); x >= 0; x--)
                KeywordArray[x] = new SQLParseKeyword();

            // Worked example: at the top level, SELECT a FROM t becomes four lines. SELECT and
            // FROM have no indent, and a and t are indented by two spaces.
            KeywordArray[0].Initialize("SELECT", true, true, true, false, false, false, false, false); // After 1.) TOP, 2.) distinct, Column List, WindowFunc OVER
            KeywordArray[1].Initialize("EXEC", true, true, true, false, false, false, false, false);
            KeywordArray[2].Initialize("WHERE", true, true, true, false, false, false, false, false);
            KeywordArray[3].Initialize("FROM", true, true, true, false, false, false, false, false); // After 1.) Column List 2.) TABLESAMPLE
            KeywordArray[4].Initialize("GROUP", true, true, false, false, false, false, false, false); //After BY, ALL
            KeywordArray[5].Initialize("ORDER", true, true, false, false, false, false, false, false); //After BY, Sort Expr, DESC, ASC
            KeywordArray[6].Initialize("HAVING", true, true, true, false, false, false, false, false);
            KeywordArray[7].Initialize("UPDATE", true, true, true, false, false, false, false, false);
            KeywordArray[8].Initialize("INSERT", true, true, false, false, false, false, false, false);
            KeywordArray[9].Initialize("VALUES", true, true, true, false, false, false, false, false); // After the ) of the columns list (can have duplicated values in lsit of values)
            KeywordArray[10].Initialize("INTO", false, false, true, false, false, false, false, false); //Only after insert
            KeywordArray[11].Initialize("SET", true, true, true, false, false, false, false, false); // After the Table Name
            // Multi-word keywords are matched one word at a time. Any whitespace between the words
            // in the source, including line breaks, matches the single space here.
            KeywordArray[12].Initialize("INNER JOIN", false, true, false, false, false, false, false, false); // after table source || FROM joined_table
            KeywordArray[13].Initialize("OUTER JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[14].Initialize("RIGHT JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[15].Initialize("LEFT JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[16].Initialize("FULL JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[17].Initialize("CROSS JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[18].Initialize("INNER", false, true, false, false, false, false, false, false);
            KeywordArray[19].Initialize("OUTER", false, true, false, false, false, false, false, false);
            KeywordArray[20].Initialize("RIGHT", false, true, false, false, false, false, false, false);
            KeywordArray[21].Initialize("LEFT", false, true, false, false, false, false, false, false);
            KeywordArray[22].Initialize("FULL", false, true, false, false, false, false, false, false);
            KeywordArray[23].Initialize("CROSS", false, true, false, false, false, false, false, false);
            KeywordArray[24].Initialize(",", false, true, false, false, false, false, false, false);
            KeywordArray[25].Initialize("AND", false, true, false, false, false, false, false, false); // after comparison || expression || NOT expression || logical OR logical
            KeywordArray[26].Initialize("OR", false, true, false, false, false, false, false, false); // after comparison || expression
            // ON starts a new line, one level deeper than the current indent.
            KeywordArray[27].Initialize("ON", false, true, false, false, false, false, true, false); // after 1.) join type, 2.) table name, 3.) Panag, 4.) table alias
            KeywordArray[28].Initialize("TOP", false, true, false, false, false, false, false, false); // Only after select
            KeywordArray[29].Initialize("NONCLUSTERED", false, true, false, false, false, false, false, false); // After index - for create
            KeywordArray[30].Initialize("CONSTRAINT", false, true, false, false, false, false, false, false); // After Create Table (COLUMN Name) SPECIAL
            KeywordArray[31].Initialize("PRIMARY", false, true, false, false, false, false, false, false); // After KEYWORD CONSTRAINT
            // WHEN, THEN, ELSE and END are written one level left of the current level. CASE
            // raises the level after itself, so inside a CASE these keywords line up with the CASE
            // keyword.
            KeywordArray[32].Initialize("WHEN", true, true, false, false, false, false, false, false);
            KeywordArray[33].Initialize("UNION", true, true, true, false, false, false, false, false); // after UNION (()) ALL Followed by general select
            KeywordArray[34].Initialize("UNION ALL", true, true, true, false, false, false, false, false); // after UNION (()) ALL Followed by general select
            KeywordArray[35].Initialize("FULL OUTER JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[36].Initialize("BY", false, false, true, false, false, false, false, false);
            KeywordArray[37].Initialize("KEY", false, false, true, false, false, false, false, false); // after primary in create statement
            KeywordArray[38].Initialize(";", false, false, true, false, false, false, false, false);
            KeywordArray[39].Initialize("THEN", true, true, true, false, false, false, false, false); // after comparison expression
            // CASE raises the indent for following tokens, and END lowers it again. The comma form
            // on the next line lets a comma followed by CASE be read as a single token.
            KeywordArray[40].Initialize("CASE", false, true, true, false, true, false, false, false);
            KeywordArray[41].Initialize(", CASE", false, true, true, false, true, false, false, false);
            KeywordArray[42].Initialize("ELSE", true, true, true, false, false, false, false, false);
            KeywordArray[43].Initialize("END", true, true, true, false, false, true, false, false);
            KeywordArray[44].Initialize("BEGIN", true, true, true, false, true, false, false, false); // before any delimieted statement
            KeywordArray[45].Initialize("RIGHT OUTER JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[46].Initialize("LEFT OUTER JOIN", false, true, false, false, false, false, false, false);
            KeywordArray[47].Initialize("INSERT INTO", true, true, false, false, false, false, false, false);
            KeywordArray[48].Initialize("JOIN", false, true, false, false, false, false, false, false);
            // BETWEEN only sets the suppress flag, so the AND in BETWEEN 1 AND 2 does not get its
            // usual line break.
            KeywordArray[49].Initialize("BETWEEN", false, false, false, false, false, false, false, true);
        }

        /// <summary>
        /// After the four strings, the flags are CanNest, ForceReturnBefore and ForceReturnAfter.
        /// With CanNest set, the contents are tokenised recursively and the pair may become a
        /// block. Quote and square-bracket pairs do not nest, and they end at the first closing
        /// text that is not a doubled escape.
        /// </summary>
        static void InitializeBrackets()
        {
            for (long x = (BracketArray.Length - 1); x >= 0; x--)
                BracketArray[x] = new SQLBracketInformation();

            BracketArray[0].Initialize("\"", "\"", "\"\"", "", false, false, false);
            BracketArray[1].Initialize("(", ")", "", "", true, false, false);
            BracketArray[2].Initialize("[", "]", "]]", "", false, false, false);
            // Block comments nest like parentheses, and ForceReturnAfter starts the text after a
            // comment on a new line.
            BracketArray[3].Initialize("/*", "*/", "", "", true, false, true);
            BracketArray[4].Initialize("'", "'", "''", "", false, false, false);
        }

        /// <summary>
        /// Top-level text starts at indent level 1, so keywords with UnIndent sit at the left
        /// margin. A bracket error does not escape this method: the lines formatted so far are
        /// kept, followed by a marker, the exception message and the original SQL.
        /// </summary>
        public static string ParseSQLString(string SQLString)
        {
            StringBuilder ReturnString = new StringBuilder(SQLString.Length);
            StringBuilder ReturnLine = new StringBuilder(MaxLineLength);

            try
            {
                ParseSQLStringSegment(SQLString, 1, 0, SQLString.Length, ReturnString, ReturnLine);
            }
            catch (Exception e)
            {
                AddLineToString(ReturnString, ReturnLine);
                ReturnString.AppendLine("<<<<<<<<<<<");
                ReturnString.AppendLine();
                ReturnString.AppendLine();
                ReturnString.AppendLine("ERROR:");
                ReturnString.AppendLine(e.Message);
                ReturnString.AppendLine();
                ReturnString.AppendLine("WHILE PROCESSING:");
                ReturnString.AppendLine(SQLString);
            }

            // Flushes the last, partly built line.
            AddLineToString(ReturnString, ReturnLine);


            return ReturnString.ToString();

        }

        /// <summary>
        /// Reads the token that starts at nPos, bounded by MaxPos, and moves nPos to its end.
        /// FoundTokenID returns the index of the matching keyword, or -1. BracketID works both
        /// ways: on input it names the nestable bracket whose close the caller is looking for, and
        /// on output it is set to the bracket's index when the token is a bracket pair.
        /// NestingCount rises by one for every nestable opening bracket read inside the token and
        /// is never lowered, so it counts pairs rather than depth.
        /// </summary>
        static void NextToken(String SQLString, int MaxPos, ref int nPos, ref int BracketID, ref int FoundTokenID, ref int NestingCount)
        {
            int nStartToken = nPos;
            int i;

            int nCurChar = nPos;
            int nStart = nPos;
            int nEnd = nPos;

            TokenParseState ParseState = TokenParseState.ParseState_Initial;
            String TokenExtensionString = null;
            String TokenString = "";

            FoundTokenID = -1;

            string TokenCache;
            int BracketT = -1;

            if (MaxPos > SQLString.Length)
                MaxPos = SQLString.Length;

            while (true)
            {
                //
                //Skip Whitespace
                //
                while (nCurChar < MaxPos && Char.IsWhiteSpace(SQLString[nCurChar]))
                    nCurChar++;

                //Check to see if we hit the end of the string while skipping whitespace
                if (nCurChar >= MaxPos)
                {
                    // Only whitespace was left, so no token is found and FoundTokenID stays -1.
                    nPos = nCurChar;
                    break;
                }

                // nEnd marks the start of the unit about to be read; the extension states use it
                // to cut that unit out.
                nEnd = nCurChar;

                //If this is the first (and most long lived) ParseState; Keep track of where we started
                if (ParseState == TokenParseState.ParseState_Initial)
                    nStart = nCurChar;

                // A word unit. Numbers, names and keywords are all read the same way here.
                if (Char.IsLetterOrDigit(SQLString[nCurChar]) || StartIdentifierTokens.IndexOf(SQLString[nCurChar]) >= 0)
                {
                    while (nCurChar < MaxPos && (Char.IsLetterOrDigit(SQLString[nCurChar]) || InnerIdentifierTokens.IndexOf(SQLString[nCurChar]) >= 0))
                    {
                        nCurChar++;
                    }
                }
                else
                {
                    //
                    //  Process any bracket pairs that exist
                    //
                    for (i = (BracketArray.Length - 1); i >= 0; i--)
                    {
                        // An opening text is accepted only if it fits before the limit. A
                        // character that starts no bracket falls through to the single-character
                        // case below.
                        if (MaxPos - nCurChar >= BracketArray[i].BracketStart.Length &&
                        (0 == String.Compare(SQLString, nCurChar, BracketArray[i].BracketStart, 0, BracketArray[i].BracketStart.Length)))
                        {
                            break;
                        }
                    }

                    if (i >= 0)
                    {
                        int MatchEnd;

                        String BracketStart = BracketArray[i].BracketStart;
                        String BracketEnd = BracketArray[i].BracketEnd;
                        String BracketEndEscape = BracketArray[i].BracketEndEscape;
                        String BracketEndPreEscape = BracketArray[i].BracketEndPreEscape;
                        bool CanNest = BracketArray[i].BracketCanNest;

                        // A nestable pair is scanned token by token through recursive calls.
                        // Quotes, square brackets and inner pairs inside it are therefore skipped
                        // as whole units and cannot end it early.
                        if (CanNest)
                        {
                            NestingCount++;
                            MatchEnd = nCurChar + BracketStart.Length;

                            int LocalBracketID = -1;

                            //Move up to the next token, if it's none of our business, ignore it
                            while (true)
                            {
                                // Passing this bracket's index lets the inner call recognise the
                                // closing text as its own token.
                                BracketID = i;
                                int PrevMatchEnd = MatchEnd;
                                int PrevNestingCount = NestingCount;
                                NextToken(SQLString, MaxPos, ref MatchEnd, ref BracketID, ref LocalBracketID, ref NestingCount);
                                // A token counts as the close only if it ends with the closing
                                // text and opened no new nestable bracket. Example: in (a(b)), the
                                // inner call for (b) raises the count from 1 to 2, so its ) is not
                                // taken as the outer close; the final ) leaves the count unchanged
                                // and ends the pair.
                                if (PrevNestingCount == NestingCount && MatchEnd <= MaxPos &&
                                    0 == String.Compare(SQLString, MatchEnd - BracketEnd.Length, BracketEnd, 0, BracketEnd.Length, true))
                                {
                                    //Hey, that's my (or our) close bracket I just saw, Yippe!
                                    nCurChar = MatchEnd;
                                    if (ParseState == TokenParseState.ParseState_Initial)
                                        ParseState = TokenParseState.ParseState_BracketEndParse;
                                    break;
                                }
                                // If the limit is reached while the pair is still open, the token
                                // runs to the limit and no exception is thrown.
                                if (MatchEnd >= MaxPos) //break for rouge looking code
                                {
                                    nCurChar = MatchEnd;
                                    break;
                                }
                            }

                            // The bracket index is reported only when the close was found and the
                            // pair was the token's first unit. A pair read while extending a
                            // dotted name leaves BracketT at -1.
                            if (ParseState == TokenParseState.ParseState_BracketEndParse)
                                BracketT = i;
                            else
                                BracketT = -1;
                        }
                        else
                        {
                            // Together with the next line, this searches from nCurChar plus the
                            // length of the opening text, that is, just after the opening text.
                            MatchEnd = nCurChar + BracketStart.Length - BracketEnd.Length;

                            MatchEnd = SQLString.IndexOf(BracketEnd, MatchEnd + BracketEnd.Length);

                            // A close that begins a doubled escape is skipped. Example: in
                            // 'it''s', the search from index 1 finds the quote at 3 and sees ''
                            // there. It searches again from 5 and finds the quote at 6, so the
                            // token covers all seven characters.
                            while (BracketEndEscape.Length > 0 && MatchEnd + BracketEndEscape.Length < MaxPos &&
                                0 == String.Compare(SQLString, MatchEnd, BracketEndEscape, 0, BracketEndEscape.Length, true))
                            {
                                MatchEnd = SQLString.IndexOf(BracketEnd, MatchEnd + BracketEndEscape.Length);
                            }

                            while (BracketEndPreEscape.Length > 0 && MatchEnd - BracketEndPreEscape.Length >= 0 &&
                                0 == String.Compare(SQLString, MatchEnd - BracketEndPreEscape.Length, BracketEndPreEscape, 0, BracketEndPreEscape.Length, true))
                            {
                                MatchEnd = SQLString.IndexOf(BracketEnd, MatchEnd + BracketEnd.Length);
                            }

                            BracketT = i;
                            if (MatchEnd >= 0)
                                nCurChar = MatchEnd + BracketEnd.Length;
                        }

                        // Only a non-nesting pair can reach here with a negative MatchEnd. The
                        // exception unwinds through every recursive call up to ParseSQLString.
                        if (MatchEnd < 0)
                        {
                            //Error: Out of space before the bracket pair ending was found
                            NestingCount = -2;
                            nCurChar = MaxPos;
                            throw new Exception("Mismatched brackets: " + BracketArray[i].BracketStart);
                        }
                    }
                    else
                    {
                        // Inside a nestable pair, a closing text for the caller's bracket ends the
                        // token at once, so it is never joined to a following dot the way an
                        // identifier is. The strict < skips this test when the close is the last
                        // text before the limit; in that case the single-character path reads it,
                        // and the caller's own ends-with check still recognises it.
                        if (BracketID >= 0 && ParseState == 0 && NestingCount > 0 && nCurChar + BracketArray[BracketID].BracketEnd.Length < MaxPos)
                        {
                            if (0 == String.Compare(SQLString, nCurChar, BracketArray[BracketID].BracketEnd, 0, BracketArray[BracketID].BracketEnd.Length, true))
                            {
                                ParseState = TokenParseState.ParseState_BracketEndParse;
                                nCurChar = nCurChar + BracketArray[BracketID].BracketEnd.Length - 1;
                            }
                        }

                        nCurChar++;
                    }
                }
                switch (ParseState)
                {
                    // The first unit's end becomes the provisional token end. Later units move
                    // nPos only when they extend the token, so a failed lookahead is dropped and
                    // read again as the next token.
                    case TokenParseState.ParseState_Initial:
                        nPos = nCurChar;

                        ParseState = TokenParseState.ParseState_LookingForIdentifierExtension;
                        TokenExtensionString = "";

                        TokenString = SQLString.Substring(nStart, nCurChar - nStart);

                        // Compares the unit with every keyword, ignoring case. An exact match sets
                        // FoundTokenID. A longer keyword with a space just past the unit's length
                        // starts the multi-word search. Example: LEFT exactly matches index 21 and
                        // also begins LEFT JOIN, so FoundTokenID becomes 21 and
                        // TokenExtensionString becomes LEFT followed by a space.
                        for (i = (KeywordArray.Length - 1); i >= 0; i--)
                        {
                            if (nCurChar - nStart <= KeywordArray[i].KeywordText.Length &&
                                0 == String.Compare(TokenString, 0, KeywordArray[i].KeywordText, 0, nCurChar - nStart, true))
                            {
                                if (nCurChar - nStart == KeywordArray[i].KeywordText.Length)
                                    FoundTokenID = i;

                                if (TokenExtensionString.Length == 0 && nCurChar - nStart < KeywordArray[i].KeywordText.Length &&
                                    System.Char.IsWhiteSpace(KeywordArray[i].KeywordText[nCurChar - nStart]))
                                {
                                    TokenExtensionString = TokenString + " ";
                                    ParseState = TokenParseState.ParseState_LookingForExtendedKeyword;
                                }

                            }
                        }

                        // Peeks at the next non-space character. A dot continues a dotted name
                        // such as dbo.t; anything else ends the token at nPos. A character in the
                        // last position before the limit is not examined.
                        while (ParseState == TokenParseState.ParseState_LookingForIdentifierExtension)
                        {
                            //Leading whitespace in the identifier extension is valid
                            while (nCurChar < MaxPos && Char.IsWhiteSpace(SQLString[nCurChar]))
                                nCurChar++;

                            if (nCurChar < MaxPos - 1)
                            {
                                nEnd = nCurChar;
                                nCurChar++;

                                if (0 == String.Compare(SQLString, nEnd, ".", 0, nCurChar - nEnd, true))
                                {
                                    TokenString = TokenString + SQLString.Substring(nEnd, nCurChar - nEnd);
                                    nPos = nCurChar;
                                    BracketT = -1;
                                    ParseState = TokenParseState.ParseState_LookingForIdentifierSecondHalf;
                                }
                                else //Fell out of the end of the identifier extension, set to end parse
                                {
                                    BracketID = BracketT;
                                    ParseState = TokenParseState.ParseState_EndParse;
                                }
                            }
                            else
                                ParseState = TokenParseState.ParseState_EndParse;
                        }

                        break;

                    // Tries the unit just read as the next word of a multi-word keyword. An exact
                    // match moves nPos and FoundTokenID to the longer keyword. If no keyword has
                    // this prefix, the state returns to Initial and the token ends where the last
                    // match ended. Example: in LEFT x the token stays LEFT with ID 21, and x is
                    // read again as the next token.
                    case TokenParseState.ParseState_LookingForExtendedKeyword:
                        BracketT = -1;
                        ParseState = TokenParseState.ParseState_Initial;

                        for (i = (KeywordArray.Length - 1); i >= 0; i--)
                        {
                            TokenCache = TokenExtensionString + SQLString.Substring(nEnd, nCurChar - nEnd);
                            if (TokenCache.Length <= KeywordArray[i].KeywordText.Length &&
                                0 == String.Compare(TokenCache, 0, KeywordArray[i].KeywordText, 0, TokenCache.Length, true))
                            {
                                if (TokenCache.Length < KeywordArray[i].KeywordText.Length &&
                                     System.Char.IsWhiteSpace(KeywordArray[i].KeywordText[TokenCache.Length]))
                                {
                                    TokenExtensionString = TokenCache + " ";
                                    ParseState = TokenParseState.ParseState_LookingForExtendedKeyword;
                                }

                                if (TokenCache.Length == KeywordArray[i].KeywordText.Length)
                                {
                                    nPos = nCurChar;
                                    FoundTokenID = i;
                                    //Hey - we found something jump out
                                    TokenString = TokenCache;
                                    BracketT = -1;
                                    // A match that is also the prefix of a longer keyword keeps
                                    // the search going. nPos already records the shorter match, so
                                    // a later failure falls back to it.
                                    if (ParseState != TokenParseState.ParseState_LookingForExtendedKeyword)
                                    {
                                        BracketID = BracketT;
                                        ParseState = TokenParseState.ParseState_EndParse;
                                    }
                                }
                            }
                        }

                        if (ParseState == TokenParseState.ParseState_Initial)
                        {
                            BracketID = BracketT;
                            ParseState = TokenParseState.ParseState_EndParse;
                        }

                        break;

                    case TokenParseState.ParseState_LookingForIdentifierExtension:

                        if (0 == String.Compare(SQLString, nEnd, ".", 0, nCurChar - nEnd, true))
                        {
                            TokenString = TokenString + SQLString.Substring(nEnd, nCurChar - nEnd);
                            nPos = nCurChar;
                            BracketT = -1;
                            ParseState = TokenParseState.ParseState_LookingForIdentifierSecondHalf;
                        }
                        else //Fell out of the identifier, (shouldn't happen) end parse
                        {
                            BracketID = BracketT;
                            ParseState = TokenParseState.ParseState_EndParse;
                        }

                        if (ParseState == TokenParseState.ParseState_LookingForIdentifierExtension)
                            throw new Exception("Unexpected Parse State: " + ParseState.ToString());

                        break;

                    // The unit after a dot is appended whole. Another dot continues the chain;
                    // otherwise the same peek as in the Initial case checks for a further dot.
                    // Example: 1.5 and a.b.c each become one token.
                    case TokenParseState.ParseState_LookingForIdentifierSecondHalf:

                        TokenString = TokenString + SQLString.Substring(nEnd, nCurChar - nEnd);
                        nPos = nCurChar;
                        if (0 == String.Compare(SQLString, nEnd, ".", 0, nCurChar - nEnd, true))
                            ParseState = TokenParseState.ParseState_LookingForIdentifierSecondHalf;
                        else
                            ParseState = TokenParseState.ParseState_LookingForIdentifierExtension;


                        while (ParseState == TokenParseState.ParseState_LookingForIdentifierExtension)
                        {
                            //Leading whitespace in the identifier extension is valid
                            while (nCurChar < MaxPos && Char.IsWhiteSpace(SQLString[nCurChar]))
                                nCurChar++;

                            if (nCurChar < MaxPos - 1)
                            {
                                nEnd = nCurChar;
                                nCurChar++;

                                if (0 == String.Compare(SQLString, nEnd, ".", 0, nCurChar - nEnd, true))
                                {
                                    TokenString = TokenString + SQLString.Substring(nEnd, nCurChar - nEnd);
                                    nPos = nCurChar;
                                    BracketT = -1;
                                    ParseState = TokenParseState.ParseState_LookingForIdentifierSecondHalf;
                                }
                                else //Fell out of the identifier, end parse
                                {
                                    BracketID = BracketT;
                                    ParseState = TokenParseState.ParseState_EndParse;
                                }
                            }
                            else
                                ParseState = TokenParseState.ParseState_EndParse;
                        }

                        break;

                    case TokenParseState.ParseState_BracketEndParse:

                        nPos = nCurChar;
                        BracketID = BracketT;
                        ParseState = TokenParseState.ParseState_EndParse;
                        break;


                    default:
                        BracketID = -2;
                        ParseState = TokenParseState.ParseState_EndParse;
                        break;
                }

                if (ParseState == TokenParseState.ParseState_EndParse ||
                    nPos >= MaxPos)
                    break;
            }
        }

        /// <summary>
        /// Copies the source range from nStart up to nEnd into ReturnLine. A new line is started
        /// when bNewLine is set, at each line break in the source text, or when appending would
        /// make the line longer than MaxLineLength plus two characters per level. Text is appended
        /// in chunks that end at a source line break or at nEnd, so the spacing inside a token is
        /// kept. Example: at level 1, a 40-character chunk moves to a new line when the current
        /// line already holds more than 42 characters.
        /// </summary>
        public static void FormatOutput(StringBuilder ReturnString, StringBuilder ReturnLine, String SQLString, int nStart, int nEnd, bool bNewLine, int IndentLevel)
        {
            int i = nStart;
            int nStartOfFirstToken = -1;
            // 1 while inside the non-white text of the current chunk, 0 while in whitespace.
            int bNonWhitespace = (!System.Char.IsWhiteSpace(SQLString[nStart])) ? 1 : 0;

            while (i <= nEnd)
            {
                if (i == nEnd || System.Char.IsWhiteSpace(SQLString[i]))
                {
                    // A line break in the source's whitespace forces a new line, so breaks written
                    // by hand survive formatting.
                    if (bNonWhitespace == 0 && i != nEnd && nEnd - i >= System.Environment.NewLine.Length &&
                        0 == String.Compare(SQLString, i, System.Environment.NewLine, 0, System.Environment.NewLine.Length, true))
                        bNewLine = true;

                    // The width is checked once per chunk, at its end, and never on an empty line.
                    // A single chunk longer than the limit is therefore kept whole.
                    if (bNonWhitespace == 1 && i == nEnd && ReturnLine.Length > 0 && ReturnLine.Length + i - nStart > MaxLineLength + IndentLevel * 2)
                        bNewLine = true;

                    if (bNewLine)
                    {
                        AddLineToString(ReturnString, ReturnLine);
                        if (bNonWhitespace == 0)
                        {
                            // Steps past the line break so its characters are not copied. i is set
                            // one short because the loop increments it.
                            if (i != nEnd && nEnd - i >= System.Environment.NewLine.Length &&
                                0 == String.Compare(SQLString, i, System.Environment.NewLine, 0, System.Environment.NewLine.Length, true))
                            {
                                nStart = i + System.Environment.NewLine.Length;
                                i = nStart - 1;
                            }
                            else
                                nStart = i - 1;
                        }

                        bNewLine = false;
                    }

                    //Add words to the line
                    if (bNonWhitespace == 1 &&
                        (i == nEnd ||
                        (i != nEnd && nEnd - i >= System.Environment.NewLine.Length &&
                        0 == String.Compare(SQLString, i, System.Environment.NewLine, 0, System.Environment.NewLine.Length, true))))
                    {
                        // For the first chunk on an empty line, copying starts at the first
                        // non-white character, so the indent from AddTextToLine is the only
                        // leading space.
                        if (!(ReturnLine.Length > 0) && !(nStartOfFirstToken < 0))
                            nStart = nStartOfFirstToken;
                        AddTextToLine(ReturnLine, IndentLevel, SQLString.Substring(nStart, i - nStart));

                        // Stepping i back re-examines the same position with the chunk closed, so
                        // a line break that ended the chunk is handled by the whitespace checks
                        // above.
                        nStart = i;
                        i--;

                        bNonWhitespace = 0;
                    }

                    if (bNewLine)
                    {
                        bNonWhitespace = 0;
                        nStartOfFirstToken = -1;
                    }

                    bNewLine = false;
                }
                else
                {
                    if (nStartOfFirstToken < 0)
                        nStartOfFirstToken = i;
                    bNonWhitespace = 1;

                }
                i++;
            }
        }

        /// <summary>
        /// Adds two spaces per level, only when the line is empty. Zero or negative levels add no
        /// indent.
        /// </summary>
        private static void AddTextToLine(StringBuilder ReturnLine, int IndentLevel, String AppendString)
        {
            if (!(ReturnLine.Length > 0))
            {
                for (int y = IndentLevel - 1; y >= 0; y--)
                    ReturnLine.Append("  ");
            }

            ReturnLine.Append(AppendString);
        }

        /// <summary>
        /// A line separator is written only before a line that follows earlier text, and an empty
        /// buffer is never flushed, so no blank lines appear.
        /// </summary>
        private static void AddLineToString(StringBuilder ReturnString, StringBuilder ReturnLine)
        {
            if (ReturnLine.Length > 0)
            {
                if (ReturnString.Length > 0)
                    ReturnString.AppendLine();

                ReturnString.Append(ReturnLine.ToString());
                ReturnLine.Length = 0;
            }
        }

        /// <summary>
        /// Formats the range from StartPos to EndPos token by token. bNeedCR carries a requested
        /// line break over to the next token. IndentAfter and UnIndentAfter change IndentLevel only
        /// for later tokens in this range, and a block recurses one level deeper for its contents.
        /// </summary>
        private static void ParseSQLStringSegment(String SQLString, int IndentLevel, int StartPos, int EndPos, StringBuilder ReturnString, StringBuilder ReturnLine)
        {
            int nPos = StartPos;
            int nStart;
            int BracketID = -1;

            bool bNeedCR = false;
            int CurKeyword = -1;
            int NestingCount;
            int i;

            bool bCreateOwnBlock;

            bool SuppressNextCR = false;

            if (EndPos > SQLString.Length)
                EndPos = SQLString.Length;

            while (true)
            {
                bCreateOwnBlock = false;
                NestingCount = 0;
                BracketID = -1;
                nStart = nPos;
                NextToken(SQLString, EndPos, ref nPos, ref BracketID, ref CurKeyword, ref NestingCount);

                // A pending suppression cancels this keyword's break before it and is then used
                // up.
                if (bNeedCR == false && CurKeyword >= 0 && KeywordArray[CurKeyword].ReturnBefore)
                {
                    bNeedCR = true;
                    if (bNeedCR && SuppressNextCR)
                    {
                        SuppressNextCR = false;
                        bNeedCR = false;
                    }
                }

                // Only nestable pairs become separate blocks. This happens when the token contains
                // more than three such pairs, when it is longer than MaxLineLength including any
                // leading whitespace, or when a ForceBracketBreak keyword appears inside it as a
                // whole word. Example: (a(b)(c)(d)) contains four pairs and becomes a block.
                if (BracketID >= 0 && BracketArray[BracketID].BracketCanNest)
                {
                    if (bCreateOwnBlock == false && NestingCount > 3)
                        bCreateOwnBlock = true;

                    if (bCreateOwnBlock == false && nPos - nStart > MaxLineLength)
                        bCreateOwnBlock = true;

                    for (i = (KeywordArray.Length - 1); i >= 0 && bCreateOwnBlock == false; i--)
                    {
                        if (KeywordArray[i].ForceBracketBreak)
                        {
                            int Location;
                            String TokenString = KeywordArray[i].KeywordText;

                            Location = nStart;

                            // Scans the token for the keyword, ignoring case. A hit counts only
                            // when the token edge or a character other than a letter or digit lies
                            // on each side, so a keyword inside a longer name does not force a
                            // break.
                            while (true)
                            {
                                if (0 == String.Compare(SQLString, Location, TokenString, 0, TokenString.Length, true))
                                {
                                    if (Location < nPos && Location >= 0 &&
                                        (Location == nStart || !Char.IsLetterOrDigit(SQLString[Location - 1])) &&
                                        (Location + TokenString.Length == nPos ||
                                        (Location + TokenString.Length < nPos - 1 && !Char.IsLetterOrDigit(SQLString[Location + TokenString.Length]))))
                                    {
                                        bCreateOwnBlock = true;
                                    }

                                    Location += TokenString.Length;
                                }
                                else
                                    Location++;

                                if (bCreateOwnBlock || Location < 0 || Location >= nPos)
                                    break;
                            }
                        }

                    }

                    if (bNeedCR == false && BracketArray[BracketID].ForceReturnBefore)
                        bNeedCR = true;
                }

                int nCurIndent = IndentLevel;
                if (CurKeyword >= 0 && KeywordArray[CurKeyword].UnIndent)
                    nCurIndent--;

                // Block layout: first any text before the opening bracket, then the opening
                // bracket alone on a line at the current level, then the contents one level
                // deeper, then the closing bracket alone on a line. The inner range excludes both
                // bracket texts.
                if (bCreateOwnBlock)
                {
                    int BracketStart;
                    // A bracket token is reported only when the pair was its first unit, so only
                    // whitespace can come before the opening text found here.
                    BracketStart = SQLString.IndexOf(BracketArray[BracketID].BracketStart, nStart);

                    FormatOutput(ReturnString, ReturnLine, SQLString, nStart, BracketStart, false, nCurIndent);

                    AddLineToString(ReturnString, ReturnLine);
                    AddTextToLine(ReturnLine, IndentLevel, BracketArray[BracketID].BracketStart);
                    AddLineToString(ReturnString, ReturnLine);
                    ParseSQLStringSegment(SQLString, IndentLevel + 1, BracketStart + BracketArray[BracketID].BracketStart.Length, nPos - BracketArray[BracketID].BracketEnd.Length, ReturnString, ReturnLine);
                    AddLineToString(ReturnString, ReturnLine);
                    AddTextToLine(ReturnLine, IndentLevel, BracketArray[BracketID].BracketEnd);
                    AddLineToString(ReturnString, ReturnLine);
                }
                else
                {
                    if (CurKeyword >= 0 && KeywordArray[CurKeyword].IndentLine)
                        FormatOutput(ReturnString, ReturnLine, SQLString, nStart, nPos, bNeedCR, nCurIndent + 1);
                    else
                        FormatOutput(ReturnString, ReturnLine, SQLString, nStart, nPos, bNeedCR, nCurIndent);

                    // The break requested for this token has now been written. Only ReturnAfter
                    // here, or ForceReturnAfter below, can request a break for the next token.
                    bNeedCR = false;
                    if (bNeedCR == false && CurKeyword >= 0 && KeywordArray[CurKeyword].ReturnAfter)
                    {
                        bNeedCR = true;
                        if (bNeedCR && SuppressNextCR)
                        {
                            SuppressNextCR = false;
                            bNeedCR = false;
                        }
                    }
                }

                if (bNeedCR == false && BracketID >= 0 && BracketArray[BracketID].ForceReturnAfter)
                    bNeedCR = true;

                // Indent changes apply from the next token onward, so CASE itself is written at
                // the old level.
                if (CurKeyword >= 0 && KeywordArray[CurKeyword].IndentAfter)
                    IndentLevel++;
                if (CurKeyword >= 0 && KeywordArray[CurKeyword].UnIndentAfter)
                    IndentLevel--;

                // The suppression stays pending until a later ReturnBefore or ReturnAfter uses it,
                // not only for the next token.
                if (CurKeyword >= 0 && KeywordArray[CurKeyword].SuppressNextNewLine)
                    SuppressNextCR = true;

                if (nPos >= EndPos)
                    break;
            }
        }

        /// <summary>
        /// One row of the keyword table. The text is compared ignoring case, with single spaces
        /// between words, and ParseSQLStringSegment reads the layout flags.
        /// </summary>
        class SQLParseKeyword
        {
            public String KeywordText;
            public Boolean UnIndent;
            public Boolean ReturnBefore;
            public Boolean ReturnAfter;
            public Boolean ForceBracketBreak;
            public Boolean IndentAfter;
            public Boolean UnIndentAfter;
            public Boolean IndentLine;
            public Boolean SuppressNextNewLine;

            public SQLParseKeyword()
            {
                KeywordText = "";
                UnIndent = false;
                ReturnBefore = false;
                ReturnAfter = false;
                ForceBracketBreak = false;
                IndentAfter = false;
                UnIndentAfter = false;
                IndentLine = false;
                SuppressNextNewLine = false;
            }

            public void Initialize(String Keyword, Boolean UnInd, Boolean RetBefore, Boolean RetAfter, Boolean ForceBreak, Boolean IndAfter, Boolean UnAfter, Boolean LineIndent, Boolean SuppressNextNew)
            {
                KeywordText = Keyword;
                UnIndent = UnInd;
                ReturnBefore = RetBefore;
                ReturnAfter = RetAfter;
                ForceBracketBreak = ForceBreak;
                IndentAfter = IndAfter;
                UnIndentAfter = UnAfter;
                IndentLine = LineIndent;
                SuppressNextNewLine = SuppressNextNew;
            }
        }

        /// <summary>
        /// One row of the bracket table: the opening and closing text, the doubled form that does
        /// not close a non-nesting pair, and the nesting and forced-break flags.
        /// </summary>
        class SQLBracketInformation
        {
            public String BracketStart;
            public String BracketEnd;
            public String BracketEndEscape;
            public String BracketEndPreEscape;
            public Boolean BracketCanNest;
            public Boolean ForceReturnBefore;
            public Boolean ForceReturnAfter;

            public SQLBracketInformation()
            {
                BracketStart = "";
                BracketEnd = "";
                BracketEndEscape = "";
                BracketEndPreEscape = "";
                BracketCanNest = false;
                ForceReturnBefore = false;
                ForceReturnAfter = false;
            }

            public void Initialize(String Start, String End, String EndEscape, String EndPreEscape, Boolean CanNest, Boolean ReturnBefore, Boolean ReturnAfter)
            {
                BracketStart = Start;
                BracketEnd = End;
                BracketEndEscape = EndEscape;
                BracketEndPreEscape = EndPreEscape;
                BracketCanNest = CanNest;
                ForceReturnBefore = ReturnBefore;
                ForceReturnAfter = ReturnAfter;
            }
        }

        /// <summary>
        /// Static fields are initialised in textual order, so this field is already false, and both
        /// arrays already exist, when the next field runs the constructor.
        /// </summary>
        static Boolean DataInitialized = false;
        /// <summary>
        /// Creating this instance during static initialisation fills the tables before any parsing
        /// method reads them.
        /// </summary>
        static SQLTextParser DataInitializer = new SQLTextParser();
    }
}
