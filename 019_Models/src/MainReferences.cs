/*
 * Holds one static, writable reference to the shared PTStrings object.
 */
using CybeBex.Strings;

namespace Models
{
    public static class MainReferences
    {
        public static PTStrings Strings;
    }
}
