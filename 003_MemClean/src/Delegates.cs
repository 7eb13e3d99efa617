/*
 * Returns the handler without the subscribers bound to the target. Static-method subscribers have
 * a null Target, so they are kept.
 */
using System;

namespace MemClean
{
    internal static class Delegates
    {
        public static Delegate Clean(Delegate handler, Object target)
        {
            if (target == null)
            {
                // Removing a delegate's whole list from itself empties it, so the result is null.
                handler = Delegate.RemoveAll(handler, handler);
            }
            else
            {
                // The loop runs over the list taken at the start, while handler is rebuilt after
                // each removal.
                foreach (Delegate subscriber in handler.GetInvocationList())
                {
                    if (subscriber.Target != null && subscriber.Target.Equals(target)) handler = Delegate.Remove(handler, subscriber);
                }
            }

            return handler;
        }
    }
}
