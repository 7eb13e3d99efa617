/*
 * Removes handlers from a delegate's invocation list and returns what remains, or null when
 * nothing remains.
 */
using System;

namespace CleanupHelpers
{
    internal static class DelegateHelpers
    {
        public static Delegate Unhook (Delegate handler, object target)
        {
            if (target == null)
            {
                handler = Delegate.RemoveAll (handler, handler);
            }
            else
            {
                // Handlers on static methods have a null Target and are kept. Example: a.M + b.N +
                // a.P with target a leaves b.N.
                foreach (Delegate invocation in handler.GetInvocationList())
                    if (invocation.Target != null && invocation.Target.Equals (target))
                        handler = Delegate.Remove (handler, invocation);
            }

            return handler;
        }

    }
}
