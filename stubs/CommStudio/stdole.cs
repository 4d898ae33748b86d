// Stand-in for stdole.IFontDisp (the OLE Automation font interface, from stdole.dll): the type of
// ISaxComm.Font. Mono has no stdole, and the wrapper only passes the font object on.
namespace stdole
{
	public interface IFontDisp { }
}
