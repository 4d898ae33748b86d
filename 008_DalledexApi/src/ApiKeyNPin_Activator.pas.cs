/*
 * Supplies new ApiKeyNPin objects through the TypeActivator contract, so code holding only the
 * activator can create one.
 */
namespace Dalledex.Api
{
using System.Runtime.CompilerServices;

  [global::RemObjects.SDK.ActivatorAttribute]
  public class ApiKeyNPin_Activator : global::RemObjects.SDK.TypeActivator  {

    [MethodImpl(MethodImplOptions.NoInlining)]
    public ApiKeyNPin_Activator() {
    }


    [MethodImpl(MethodImplOptions.NoInlining)]
    public override object CreateInstance() {
      // Each call returns a separate new object.
      return new ApiKeyNPin();
    }
  }
}
