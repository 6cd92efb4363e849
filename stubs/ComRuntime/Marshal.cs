// Stand-in for the COM runtime's Marshal.ReleaseComObject, compiled into LinkAadharStatus where
// there is no COM (the type in source wins over mscorlib's, warning CS0436). Mono's own call
// throws for any object that isn't a COM object, and the Excel stand-in's objects are plain
// managed objects that hold no COM reference to release: they are left to the garbage collector.
namespace System.Runtime.InteropServices
{
    internal static class Marshal
    {
        public static int ReleaseComObject(object o)
        {
            if (o == null)
                throw new ArgumentException("Value cannot be null.", nameof(o));
            return 0;
        }
    }
}
