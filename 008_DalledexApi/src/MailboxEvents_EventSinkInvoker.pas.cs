/*
 * Delivers a mailbox-items-ready event by calling OnMailboxItemsReady, without arguments, on each
 * registered handler in index order.
 */
namespace Dalledex.Api
{
using System;
using System.Runtime.CompilerServices;

  public class MailboxEvents_EventSinkInvoker : global::RemObjects.SDK.EventSinkInvoker  {

    [MethodImpl(MethodImplOptions.NoInlining)]
    public static void Invoke_OnMailboxItemsReady(global::RemObjects.SDK.IROEventSinkHandlers __Handlers, global::RemObjects.SDK.IMessage __Message) {
      // With no handlers nothing runs; a handler not implementing IMailboxEvents, or one that
      // throws, ends the loop and later handlers are skipped.
      for (int __idx = 0; (__idx < __Handlers.Count); __idx = (__idx + 1)) {
        ((global::Dalledex.Api.IMailboxEvents)(__Handlers[__idx])).OnMailboxItemsReady();
      }
    }


    [MethodImpl(MethodImplOptions.NoInlining)]
    public MailboxEvents_EventSinkInvoker() {
    }
  }
}
