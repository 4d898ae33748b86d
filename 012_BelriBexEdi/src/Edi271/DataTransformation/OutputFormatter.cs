/*
 * Base for the text formatters. It supplies the character used to underline headers and a lookup
 * of code descriptions, which derived formatters reach through GetCodeDescription.
 */
namespace BelriBex.Edi.Edi271.DataTransformation
{
    // This is the base class for formatted output.
    public class OutputFormatter
    {
        // Constants
        protected const char HeaderUnderlineCharacter = '¯';
        protected EdiCodeDescriptions _ediCodeDescriptions;

        #region CONSTRUCTORS
        public OutputFormatter()
        {
            _ediCodeDescriptions = new EdiCodeDescriptions();
        }
        #endregion

        ////////////////////////////////////////////////////////
        #region PROPERTIES
        public EdiCodeDescriptions EdiCodeDescriptions
        {
            get { return _ediCodeDescriptions; }
            // Replacing the lookup changes the descriptions returned by every later
            // GetCodeDescription call.
            set { _ediCodeDescriptions = value; }
        }
        #endregion

        #region INTERNAL METHODS
        protected string GetCodeDescription(int listID, string code)
        {
            // Passes the list ID and code straight to whichever lookup is currently set.
            return _ediCodeDescriptions.GetCodeDescription(listID, code);
        }
        #endregion
    }
}
