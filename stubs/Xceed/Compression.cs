// Stand-in for Xceed's Xceed.Compression namespace, written for this program from its callers: the method
// a zip archive compresses the files it takes with (the values are the zip format's method codes).
namespace Xceed.Compression
{
    public enum CompressionMethod
    {
        Stored = 0,
        Deflated = 8
    }
}
