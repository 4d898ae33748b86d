/*
 * Supplies MedicationInfo1 objects to the RemObjects SDK through a TypeActivator subclass, marked
 * with ActivatorAttribute, that overrides CreateInstance.
 */
using RemObjects.SDK;
using Dalledex.Api;

namespace Dalledex.Api {
  [RemObjects.SDK.ActivatorAttribute()]
  public class MedicationInfo1_Activator : RemObjects.SDK.TypeActivator {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public MedicationInfo1_Activator() {
    }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public override object CreateInstance() {
      // No caching: every call constructs and returns a distinct MedicationInfo1.
      return new MedicationInfo1();
    }
  }
}
