/*
 * Lists the fields and properties of a type through Type.FindMembers with a filter that accepts
 * every candidate, so selection is made by the member-type mask and binding flags alone.
 */
using System;
using System.Reflection;

namespace CleanupHelpers
{
    public static class FindHelpers
    {
        private static bool FindFilter (MemberInfo info, object criteria)
        {
            return true;
        }

        public static MemberInfo[] Find (Type t)
        {
            return Find (t, false);
        }

        public static MemberInfo[] Find (Type t, bool staticOnly)
        {
            return Find (t, MemberTypes.Field | MemberTypes.Property, staticOnly);
        }

        public static MemberInfo[] Find (Type t, MemberTypes types, bool staticOnly)
        {
            // Static members of any visibility are always included; instance members are added
            // unless staticOnly is set.
            var flags = BindingFlags.Public |
                        BindingFlags.NonPublic |
                        (staticOnly ? 0 : BindingFlags.Instance) |
                        BindingFlags.Static;

            return t.FindMembers (types, flags, FindFilter, null);
        }
    }
}
