/*
 * Counts converted and transferred HL7 messages within a date range for a connection, split by
 * success.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Counts converted and transferred HL7 messages.
    /// </summary>
    [ComVisible(false)]
    public interface IHL7Reporting
    {
        /// <summary>
        /// Direction is a plain int here, while IHL7Tables uses eMessageDirection.
        /// </summary>
        int GetMessageConversionCount(DateTime Sd, DateTime Ed, String ConName, int Direction, eHL7EventType eType, bool SuccessfulFlag);

        int GetMessageTransferCount(DateTime Sd, DateTime Ed, String ConName, bool SuccessfulFlag);
    }
}
