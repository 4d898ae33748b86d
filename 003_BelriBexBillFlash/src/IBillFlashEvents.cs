/*
 * Dispatch-only COM interface: clients bind through IDispatch by name or DISPID. Its three members
 * take an ePayTokenResult, a URL and a token string.
 */
using System.Runtime.InteropServices;

namespace BelriBex.BillFlash
{
    [ComVisible(true)]
    [Guid("872D3F04-B641-4439-968F-9D0458FFDA08")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBillFlashEvents
    {
        void OnEPayTokenOperationCompleted(ePayTokenResult result);
        bool OnShowInBrowserRequested(string url);

        void RemoveToken_UserCancelled(string token);
    }
}
