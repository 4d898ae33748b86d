/*
 * Describes a message that exposes read-only receiver settings and can be rendered three ways: as
 * a string, as an XmlDocument or as a plain object.
 */
using System;
using System.Xml;

namespace BelriBex.Edi
{
    public interface IEdiMessage
    {
        string ReceiverLoginID { get; }
        string ReceiverLoginPassword { get; }
        string ReceiverCode { get; }
        string ReceiverServerUrl { get; }
        string ReceiverCertificateFile { get; }
        string ReceiverHostName { get; }
        int ReceiverID { get; }

        string ToString();
        XmlDocument ToXml();
        Object ToObject();
    }
}
