/*
 * Static factories return client proxies for the provider and billing services as interfaces; each
 * overload passes its arguments straight to a proxy constructor, differing only in whether a
 * message and channel, a remote service, or an address is given.
 */
namespace Dalledex.Api {
using System;

///<summary>
///
///            Provider interface
///          </summary>
        public class CoProvider {
/// <summary>
/// Uses the caller's message and channel as given.
/// </summary>
public static IProvider Create(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel) {
		return new Provider_Proxy(aMessage, aClientChannel);
}

public static IProvider Create(RemObjects.SDK.IRemoteService aRemoteService) {
		return new Provider_Proxy(aRemoteService);
}
/// <summary>
/// Only the address reaches the proxy constructor.
/// </summary>
public static IProvider Create(Uri aUri) {
		return new Provider_Proxy(aUri);
}
public static IProvider Create(String aUrl) {
		return new Provider_Proxy(aUrl);
}}
///<summary>
///
///            Billing interface
///          </summary>
        public class CoBilling {
/// <summary>
/// Mirrors the provider factory's four overloads.
/// </summary>
public static IBilling Create(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel) {
		return new Billing_Proxy(aMessage, aClientChannel);
}

public static IBilling Create(RemObjects.SDK.IRemoteService aRemoteService) {
		return new Billing_Proxy(aRemoteService);
}
public static IBilling Create(Uri aUri) {
		return new Billing_Proxy(aUri);
}
public static IBilling Create(String aUrl) {
		return new Billing_Proxy(aUrl);
}}
}
