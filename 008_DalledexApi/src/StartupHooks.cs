// The start-up and protection hooks that the activators and factories call (CurrentServiceStartup,
// Startup.ModuleInitializer, RuntimeProtection.Bootstrap, __Hydrator). Their classes are not in the tree
// and their work is unknown; nothing here needs it, so each does nothing.
namespace Dalledex.Api
{
	static class CurrentServiceStartup { public static void EnsureEntryAssemblyLoaded() { } }
	static class __Hydrator { public static void __Init() { } }
}
namespace Startup { static class ModuleInitializer { public static void Initialize() { } } }
namespace RuntimeProtection { static class Bootstrap { public static void Initialize() { } } }
