/*
 * Cleans the static fields of one type, either wiping them entirely or removing only references to
 * a given target.
 */
using System;
using System.Reflection;

namespace CleanupHelpers
{
    public static class StaticHelpers
    {
        internal static void Cleanup(Type owner)
        {
            if (owner == null)
                throw new InvalidOperationException("A valid Type must be specified.");

            // With a null target, static delegates become null, collections are purged through
            // CollectionHelpers and static components lose all event handlers.
            ComponentHelpers.Cleanup(null, FindHelpers.Find(owner, MemberTypes.Field, true), null);
        }

        public static void Cleanup(Type owner, object target)
        {
            if (owner == null)
                throw new InvalidOperationException("A valid Type must be specified.");

            if (target == null)
                throw new InvalidOperationException("A valid target must be specified.");

            ComponentHelpers.Cleanup(null, FindHelpers.Find(owner, MemberTypes.Field, true), target);
        }
    }
}
