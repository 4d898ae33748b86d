/*
 * Runs a transaction through ProcessTransaction and holds its request message, its response
 * message and a batch ID.
 */
namespace BelriBex.Edi
{
    public interface IEdiTransactionProcessor
    {
        void ProcessTransaction();
        IEdiMessage Request { get; set; }
        IEdiMessage Response { get; set; }

		int BatchID { get; set; }
    }
}
