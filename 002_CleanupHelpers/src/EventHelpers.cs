/*
 * Removes, by reflection, each delegate entry whose invocation target equals a given object from
 * the fields of an instance or a static type, and clears Component fields that hold that object.
 * Both public entry points collect public, non-public, instance and static fields and hand them to
 * the private field walker. The walker writes each delegate field back with the pruned delegate
 * from the internal delegate-level method, which FormHelpers also calls. Components as parents are
 * refused and left to FormHelpers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;

namespace CleanupHelpers
{
   /// <summary>EventHelpers library helps event delegates.</summary>
   public static class EventHelpers
    {
       #region Methods - Private

          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="handler"></param>
          /// <param name="target"></param>
          /// <returns></returns>
          internal static Delegate Unsubscribe(Delegate handler, Object target)
          {
             // GetInvocationList returns a separate array, so reassigning handler inside the loop
             // does not disturb the iteration.
             foreach (Delegate check in handler.GetInvocationList())
             {
                // Static-method entries have a null Target and always stay. Example:
                // A(x)+B(y)+C(x) with target x leaves only B.
                if (check.Target != null && check.Target.Equals(target))
                   handler = Delegate.Remove(handler, check);
             }

             // This is null when every entry pointed at the target.
             return handler;
          }


          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="parent"></param>
          /// <param name="fields"></param>
          /// <remarks>
          /// UnsubscribeforCollection(...)
          /// </remarks>
          private static void Unsubscribe(Object parent, FieldInfo[] fields, Object target)
          {
             foreach (FieldInfo field in fields)
             {
                object value = field.GetValue(parent);

                if (value is Delegate)
                {
                   // Writing back a null result empties the event field.
                   field.SetValue(parent, Unsubscribe(value as Delegate, target));
                }
                else if (value is Component && value.Equals(target))
                {
                   // Only a Component field that holds the target itself is set to null.
                   field.SetValue(parent, null);
                }
             }
          }
       #endregion

       #region Methods - Public

          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="global"></param>
          /// <param name="target"></param>
          public static void Unsubscribe(Type global, Object target)
          {
             // A static class is marked abstract in metadata, so this flag is the test used.
             if (!global.IsAbstract)
                throw new InvalidOperationException("The global Type specified is not a static type.");

             // A null parent is passed because static fields are read without an instance.
             Unsubscribe(null, global.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.Static | BindingFlags.NonPublic), target);
          }


          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="parent"></param>
          /// <param name="target"></param>
          public static void Unsubscribe(Object parent, Object target)
          {
             if (parent is Component)
                throw new InvalidOperationException("Do not use EventHelpers.Unsubscribe on Forms or Components. Use FormHelpers.Unsubscribe instead.");
             
             // GetType gives the runtime type, so fields added by derived classes are walked as
             // well.
             Unsubscribe(parent, parent.GetType().GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.Static | BindingFlags.NonPublic), target);
          }

       #endregion
    }
}
