/*
 * Hands out a transaction processor built from a data-access initializer, and carries a settable
 * user name and service type.
 */
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi
{
	public interface IEdiMessageInitializer
    {
		IEdiTransactionProcessor
			GetTransactionProcessor(BelriBex.Shared.DataAccess.DataAccessInitializer
			dataAccessInitializer);

        string UserName { get; set; }
        string ServiceType { get; set; }
    }
}
