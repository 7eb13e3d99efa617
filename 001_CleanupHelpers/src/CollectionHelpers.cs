/*
 * Removes references to a target object from non-generic collections, or empties them when no
 * target is given. The public entry point sends lists and dictionaries to separate private
 * walkers. Both walkers remove plain entries equal to the target and hand delegate entries to
 * DelegateHelpers.Unhook, dropping an entry once its delegate has no handlers left.
 */
using System;
using System.Collections;

namespace CleanupHelpers
{
    internal static class CollectionHelpers
    {
        /// <summary>
        /// Entries are removed by key. A delegate value whose every handler belonged to the target
        /// comes back null, so its key is removed rather than left mapped to null.
        /// </summary>
        private static void Cleanup(IDictionary list, object target)
        {
            if (list != null && list.Count > 0)
            {
                if (target == null)
                {
                    list.Clear();
                }
                else
                {
                    // The keys are copied first because changing the dictionary while enumerating
                    // its live Keys collection would invalidate the enumerator.
                    object[] keys = new object[list.Count];
                    list.Keys.CopyTo(keys, 0);
                    foreach (object key in keys)
                    {
                        object value = list[key];
                        if (value is Delegate)
                        {
                            list[key] = DelegateHelpers.Unhook((Delegate) value, target);
                            if (list[key] == null)
                                list.Remove(key);
                        }
                        else if (value != null && value.Equals(target))
                        {
                            list.Remove(key);
                        }
                    }
                }
            }
        }

        private static void Cleanup(IList list, object target)
        {
            if (list != null && list.Count > 0)
            {
                if (target == null)
                {
                    list.Clear();
                }
                else
                {
                    object[] values = new object[list.Count];
                    list.CopyTo(values, 0);
                    for (int i = 0; i < values.Length; i++)
                    {
                        object value = values[i];
                        if (value is Delegate)
                        {
                            // The snapshot index cannot be reused, because earlier removals shift
                            // later elements down, so the delegate's current position is looked up
                            // again.
                            int index = list.IndexOf(value);
                            if (index >= 0)
                            {
                                list[index] = DelegateHelpers.Unhook((Delegate) value, target);
                                if (list[index] == null)
                                    list.RemoveAt(index);
                            }
                        }
                        else if (value != null && value.Equals(target))
                        {
                            list.Remove(value);
                        }
                    }
                }
            }
        }

        public static void Cleanup (ICollection list, object target)
        {
            Cleanup(list, target, true);
        }

        /// <summary>
        /// With purgeLists false only dictionaries are cleaned; a collection that is neither a list
        /// nor a dictionary is left untouched either way.
        /// </summary>
        public static void Cleanup (ICollection list, object target, bool purgeLists)
        {
            if (list != null && list.Count > 0)
            {
                if (list is IList) // Definelist, Conditionlist...
                {
                    if (!purgeLists)
                        return;

                    if (!((IList) list).IsReadOnly)
                    {
                        Type t = list.GetType();
                        // Generic lists are never touched here, nor arrays when a target is given:
                        // an array has a fixed size, so no element can be removed from it.
                        if (!t.IsGenericType &&
                            (t.IsArray && target != null) == false)
                        {
                            // An array reaches this only with a null target, and clearing an array
                            // resets its elements to their defaults instead of shrinking it.
                            Cleanup((IList) list, target);
                        }
                    }
                }
                else if (list is IDictionary)
                {
                    Cleanup ((IDictionary) list, target);
                }
            }
        }
    }
}
