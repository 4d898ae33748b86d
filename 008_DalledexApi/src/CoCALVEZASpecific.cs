/*
 * Builds client-side proxies for a remote service. Each static Create overload passes its argument
 * (a message plus channel, an existing remote service, a Uri or a URL string) straight to a
 * CALVEZASpecific_Proxy constructor and returns the new proxy. No state is kept between calls, so
 * every call yields a separate proxy.
 */
using System;
using RemObjects.SDK;
using RemObjects.SDK.Types;
namespace Dalledex.Api
{
    /// <summary>
    /// Factory for the CALVEZASpecific proxy; every overload returns it typed as IMSLSpecific, so
    /// callers depend only on the interface.
    /// </summary>
    public  class CoCALVEZASpecific
    {
        /// <summary>
        /// NoInlining stops the JIT from inlining this factory, so each call keeps its own frame;
        /// every member here carries the same attribute.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Dalledex.Api.IMSLSpecific Create(global::RemObjects.SDK.IMessage aMessage, global::RemObjects.SDK.IClientChannel aClientChannel)
        {
            // Message and channel are passed through as given, with no null check at this level.
            return new Dalledex.Api.CALVEZASpecific_Proxy(aMessage, aClientChannel);
        }    
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Dalledex.Api.IMSLSpecific Create(global::RemObjects.SDK.IRemoteService aRemoteService)
        {
            return new Dalledex.Api.CALVEZASpecific_Proxy(aRemoteService);
        }    
    
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Dalledex.Api.IMSLSpecific Create(System.Uri aUri)
        {
            return new Dalledex.Api.CALVEZASpecific_Proxy(aUri);
        }  
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Dalledex.Api.IMSLSpecific Create(string aUrl)
        {
            // The string form differs from the Uri form only in the argument type handed to the
            // proxy constructor.
            return new Dalledex.Api.CALVEZASpecific_Proxy(aUrl);
        }

        /// <summary>
        /// The constructor is empty and instances hold no state, since every Create is static.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public CoCALVEZASpecific()
        {
        }
    }
}
