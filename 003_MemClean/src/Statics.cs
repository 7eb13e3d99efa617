/*
 * Cleans the static fields of a type. The internal overload passes a null target, which empties
 * the delegates and collections they hold. The public overload detaches only the given target and
 * rejects null.
 */
using System;
using System.Reflection;

namespace MemClean
{
    public static class Statics
    {
        internal static void Clean(Type owner)
        {
            if (owner == null) throw new InvalidOperationException("A valid Type must be specified.");

            Components.Clean(null, Members.Find(owner, MemberTypes.Field, true), null);
        }

        public static void Clean(Type owner, Object target)
        {
            if (owner == null) throw new InvalidOperationException("A valid Type must be specified.");

            if (target == null) throw new InvalidOperationException("A valid target must be specified.");

            Components.Clean(null, Members.Find(owner, MemberTypes.Field, true), target);
        }
    }
}
