/*
 * Lists the fields and/or properties of a type, public and non-public. Static members are always
 * included, and instance members too unless staticOnly is set. FindFilter accepts every member it
 * is given.
 */
using System;
using System.Reflection;

namespace MemClean
{
    internal static class Members
    {
        private static Boolean FindFilter(MemberInfo info, Object criteria)
        {
            return true;
        }

        public static MemberInfo[] Find(Type t)
        {
            return Find(t, false);
        }

        public static MemberInfo[] Find(Type t, Boolean staticOnly)
        {
            return Find(t, MemberTypes.Field | MemberTypes.Property, staticOnly);
        }

        public static MemberInfo[] Find(Type t, MemberTypes types, Boolean staticOnly)
        {
            BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static;

            if (!staticOnly) flags |= BindingFlags.Instance;

            // Members declared on the type itself and inherited ones are both returned, as
            // FindMembers reports them for these flags.
            return t.FindMembers(types, flags, new MemberFilter(FindFilter), null);
        }
    }
}
