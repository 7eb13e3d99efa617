/*
 * Removes references to a target object from dictionaries, lists and arrays. A delegate entry
 * loses the subscribers whose Target equals the target, through Delegates.Clean, and any other
 * entry equal to the target is removed. When the target is null, the whole collection is cleared
 * instead. The public overload picks the path from the runtime type. Arrays cannot shrink, so
 * matching slots are set to null rather than removed.
 */
using System;
using System.Collections;

namespace MemClean
{
    internal static class Collections
    {
        private static void Clean(IDictionary list, Object target)
        {
            if (list != null && list.Count > 0)
            {
                if (target == null)
                {
                    list.Clear();
                }
                else
                {
                    // Keys are copied to an array first, so that entries can be replaced or
                    // removed inside the loop without disturbing an enumeration of the live key
                    // collection.
                    Object[] keys = new Object[list.Count];

                    list.Keys.CopyTo(keys, 0);

                    foreach (Object key in keys)
                    {
                        Object value = list[key];

                        if (value is Delegate)
                        {
                            list[key] = Delegates.Clean((Delegate)value, target);

                            // When Delegates.Clean removed every subscriber it returns null, and
                            // the entry is dropped rather than kept with a null value.
                            if (list[key] == null) list.Remove(key);
                        }
                        else
                        {
                            if (value != null && value.Equals(target))
                            {
                                list.Remove(key);
                            }
                        }
                    }
                }
            }
        }

        private static void Clean(IList list, Object target)
        {
            if (list != null && list.Count > 0)
            {
                if (target == null)
                {
                    list.Clear();
                }
                else
                {
                    Object[] items = new Object[list.Count];

                    list.CopyTo(items, 0);

                    foreach (Object item in items)
                    {
                        if (item is Delegate)
                        {
                            // The position is looked up again for each item because earlier
                            // removals shift later items down.
                            int position = list.IndexOf(item);

                            list[position] = Delegates.Clean((Delegate)item, target);

                            // An emptied delegate leaves no null slot behind; the slot is removed.
                            if (list[position] == null) list.RemoveAt(position);
                        }
                        else
                        {
                            if (item != null && item.Equals(target))
                            {
                                list.Remove(item);
                            }
                        }
                    }
                }
            }
        }

        private static void Clean(Array array, Object target)
        {
            if (array != null)
            {
                if (target == null)
                {
                    Array.Clear(array, 0, array.Length);
                }
                else
                {
                    // Walks every index tuple like an odometer, stepping the last dimension first.
                    // For a 2x3 array it visits [0,0], [0,1], [0,2], then carries to [1,0] through
                    // [1,2], and ends when indices[0] reaches 2 and index drops to -1.
                    int[] indices = new int[array.Rank];

                    for (int index = array.Rank - 1; index >= 0;)
                    {
                        if (indices[index] == array.GetLength(index))
                        {
                            index--;
                        }
                        else
                        {
                            // A dimension other than the last one is only advanced as a carry. If
                            // it has not overflowed, all later dimensions restart at 0 and the
                            // walk returns to the last dimension.
                            if (index < array.Rank - 1)
                            {
                                indices[index]++;

                                if (indices[index] != array.GetLength(index))
                                {
                                    for (int n = index + 1; n < indices.Length; n++)
                                        indices[n] = 0;

                                    index = array.Rank - 1;
                                }
                            }
                            else
                            {
                                Object value = array.GetValue(indices);

                                if (value is Delegate)
                                {
                                    // The array keeps its length, so a fully emptied delegate is
                                    // stored back as null.
                                    array.SetValue(Delegates.Clean((Delegate)value, target), indices);
                                }
                                else
                                {
                                    if (value != null && value.Equals(target))
                                    {
                                        array.SetValue(null, indices);
                                    }
                                }

                                indices[index]++;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Entry point. Empty collections are skipped, and so are read-only lists; arrays report
        /// IsReadOnly false, so they are cleaned. Collections that are neither IList nor
        /// IDictionary are left untouched.
        /// </summary>
        public static void Clean(ICollection list, Object target)
        {
            if (list != null && list.Count > 0)
            {
                if (list is IList)
                {
                    if (!((IList)list).IsReadOnly)
                    {
                        if (list is Array) Clean((Array)list, target);
                        else Clean((IList)list, target);
                    }
                }
                else
                {
                    if (list is IDictionary)
                    {
                        Clean((IDictionary)list, target);
                    }
                }
            }
        }
    }
}
