/*
 * Three static factory classes each hand back a remote-service proxy typed only by its interface:
 * CoPatient gives IPatient, CoMedication gives IMedication and CoTerminology gives ITerminology.
 * Every Create overload passes its one or two arguments unchanged to the matching proxy
 * constructor and returns the new object. No state is kept or shared between calls, so overloads
 * can be called in any order.
 */
using System;
using RemObjects.SDK;
using System.Windows.Forms;

namespace Dalledex.Api {
  /// <summary>
  /// Callers get an IPatient without naming Patient_Proxy, so they depend only on the interface.
  /// </summary>
  public class CoPatient {
    /// <summary>
    /// NoInlining keeps the JIT from inlining this method into its caller, so it stays a distinct
    /// call; every member in these classes carries the same attribute.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IPatient Create(IMessage aMessage, IClientChannel aClientChannel) {
      return new Patient_Proxy(aMessage, aClientChannel);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IPatient Create(IRemoteService aRemoteService) {
      return new Patient_Proxy(aRemoteService);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IPatient Create(System.Uri aUri) {
      return new Patient_Proxy(aUri);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IPatient Create(String aUrl) {
      return new Patient_Proxy(aUrl);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public CoPatient() : base() {
    }
  } // CoPatient
} // Dalledex.Api
namespace Dalledex.Api {
  /// <summary>
  /// Has the same four overloads as CoPatient, each returning a Medication_Proxy typed as
  /// IMedication.
  /// </summary>
  public class CoMedication {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IMedication Create(IMessage aMessage, IClientChannel aClientChannel) {
      return new Medication_Proxy(aMessage, aClientChannel);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IMedication Create(IRemoteService aRemoteService) {
      return new Medication_Proxy(aRemoteService);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IMedication Create(System.Uri aUri) {
      return new Medication_Proxy(aUri);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static IMedication Create(String aUrl) {
      return new Medication_Proxy(aUrl);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public CoMedication() : base() {
    }
  } // CoMedication
} // Dalledex.Api
namespace Dalledex.Api {
  /// <summary>
  /// Has the same four overloads again, each returning a Terminology_Proxy typed as ITerminology.
  /// </summary>
  public class CoTerminology {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static ITerminology Create(IMessage aMessage, IClientChannel aClientChannel) {
      return new Terminology_Proxy(aMessage, aClientChannel);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static ITerminology Create(IRemoteService aRemoteService) {
      return new Terminology_Proxy(aRemoteService);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static ITerminology Create(System.Uri aUri) {
      return new Terminology_Proxy(aUri);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public static ITerminology Create(String aUrl) {
      // The string is passed on as is, and no check of its form is made here.
      return new Terminology_Proxy(aUrl);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public CoTerminology() : base() {
    }
  } // CoTerminology
} // Dalledex.Api
