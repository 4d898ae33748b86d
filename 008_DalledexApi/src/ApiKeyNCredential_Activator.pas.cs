/*
 * Supplies new ApiKeyNCredential objects through the TypeActivator contract, so code holding only
 * the activator can create one.
 */
namespace Dalledex.Api
{
using System.Runtime.CompilerServices;

  [global::RemObjects.SDK.ActivatorAttribute]
  public class ApiKeyNCredential_Activator : global::RemObjects.SDK.TypeActivator  {

    [MethodImpl(MethodImplOptions.NoInlining)]
    public ApiKeyNCredential_Activator() {
    }


    [MethodImpl(MethodImplOptions.NoInlining)]
    public override object CreateInstance() {
      // Each call builds a separate, fresh instance.
      return new ApiKeyNCredential();
    }
  }
}
