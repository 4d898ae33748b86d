/*
 * Gives the RemObjects SDK a TypeActivator, marked with ActivatorAttribute, whose CreateInstance
 * override builds AllergyInfo1 objects on request.
 */
using RemObjects.SDK;
using Dalledex.Api;

namespace Dalledex.Api {
  [RemObjects.SDK.ActivatorAttribute()]
  public class AllergyInfo1_Activator : RemObjects.SDK.TypeActivator {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public AllergyInfo1_Activator() {
    }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public override object CreateInstance() {
      // Each call returns a separate new instance, typed only as object.
      return new AllergyInfo1();
    }
  }
}
