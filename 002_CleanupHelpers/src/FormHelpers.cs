#define ROBUST

using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;

namespace CleanupHelpers
{
   /// <summary>FormHelpers facilitate working with windows forms.</summary>
   public static class FormHelpers
    {
       #region Methods - Private
     
          /// <summary>
          /// Method: Invoke
          /// </summary>
          /// <param name="target"></param>
          /// <param name="name"></param>
          /// <returns></returns>
          /// <remarks>
          /// Invoke(...)
          /// </remarks>
          private static object Invoke(object target, String name)
          {
             return target.GetType().InvokeMember(name,
                BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.InvokeMethod,
                null, target, null);
          }


          /// <summary>
          /// Method: GetValue
          /// </summary>
          /// <param name="target"></param>
          /// <param name="name"></param>
          /// <returns></returns>
          /// <remarks>
          /// Invoke(...)
          /// </remarks>
          private static object GetValue(object target, String name, MemberTypes type)
          {
             if (type != MemberTypes.Field && type != MemberTypes.Property)
                throw new InvalidOperationException("GetValue can only retreive values for Properties or Fields.");

             // Mono names EventHandlerList's private fields with a leading underscore (_head, _handler, ...).
             if (type == MemberTypes.Field && target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public) == null)
                name = "_" + name;

             return target.GetType().InvokeMember(name,
                (BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public) | (type == MemberTypes.Property ? BindingFlags.GetProperty : BindingFlags.GetField),
                null, target, null);
          }


          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="parent"></param>
          /// <param name="fields"></param>
          /// <param name="target"></param>
          /// <remarks>
          /// UnsubscribeforCollection(...)
          /// </remarks>
          private static void Unsubscribe(Component parent, FieldInfo[] fields, Form target)
          {
             foreach (FieldInfo field in fields)
             {
                object value = field.GetValue(parent);

                if (value is Component)
                {
                   Unsubscribe(value as Component, target);

                   if (value.Equals(target))
                      field.SetValue(parent, null);
                }
                else if (value is Delegate)
                {
                   field.SetValue(parent, EventHelpers.Unsubscribe(value as Delegate, target));
                }
             }
          }


          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="parent"></param>
          /// <param name="target"></param>
          /// <remarks>
          /// UnsubscribeforCollections(...)
          /// </remarks>
          private static void Unsubscribe(Component parent, Form target)
          {
             if (parent != null)
             {
                EventHandlerList events = GetValue(parent, "Events", MemberTypes.Property) as EventHandlerList;

                if (events != null)
                {
                   object current = GetValue(events, "head", MemberTypes.Field);

                   while (current != null)
                   {
                      object handler = GetValue(current, "handler", MemberTypes.Field);

                      if (handler != null)
                      {
                         if (target != null)
                         {
                            // Only the target's own handlers go; the others stay under the same key.
                            events.RemoveHandler(GetValue(current, "key", MemberTypes.Field), handler as Delegate);
                            events.AddHandler(GetValue(current, "key", MemberTypes.Field), EventHelpers.Unsubscribe(handler as Delegate, target));
                         }
                         else
                         {
                            events.RemoveHandler(GetValue(current, "key", MemberTypes.Field), handler as Delegate);
                         }
                      }

                      current = GetValue(current, "next", MemberTypes.Field);
                   }
                }
             }
          }


          /// <summary>
          /// Method: Dispose
          /// </summary>
          /// <param name="target"></param>
          /// <remarks>
          /// Unsubscribes the handlers and references held by the specified parent component
          /// that point to the target form.
          /// </remarks>
          private static void Dispose(Component parent, Form target)
          {
             if (parent != null)
             {
                Unsubscribe(parent, parent.GetType().GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.Static | BindingFlags.NonPublic), target);
                Unsubscribe(parent, target);
             }
          }


          /// <summary>
          /// Method: DrillDown
          /// </summary>
          /// <param name="controls"></param>
          /// <remarks>
          /// DrillDown(...) drills down to each control in the collection of controls as specified
          /// by 'controls' argument and invokes 'Dispose' on each 'control' in the collection.
          /// </remarks>
          private static void DrillDown(Control.ControlCollection controls)
          {
             DrillDown(controls, null);
          }


          /// <summary>
          /// Method: DrillDown
          /// </summary>
          /// <param name="controls"></param>
          /// <remarks>
          /// DrillDown(...) drills down to each control in the collection of controls as specified
          /// by 'controls' argument and invokes 'Dispose' on each 'control' in the collection.
          /// </remarks>
          private static void DrillDown(Control.ControlCollection controls, Form target)
          {
             foreach (Control control in controls)
             {
                if (control.Controls != null)
                   DrillDown(control.Controls, target);

                Dispose(control, target);
             }
          }


          /// <summary>
          /// Method: DrillUp
          /// </summary>
          /// <remarks>
          /// DrillUp(...) drills up, starting with the 'target' form by invoking DrillDown
          /// on each control, within each control all the way up to the 'target' form's
          /// 'top most' owner.  DrillUp(...) then moves on from the parent, passing the same
          /// target along, as follows...
          /// 
          ///    if (parent.MdiParent != null)
          ///        return DrillUp(parent.MdiParent);
          ///     else if (parent.Owner != null)
          ///        return DrillUp(parent.Owner);
          ///     else
          ///        return DrillUp(parent.ParentForm);
          ///     
          /// </remarks>
          private static void DrillUp(Form parent, Form target)
          {
             if (parent != null)
             {
                if (!parent.Equals(target))
                   DrillDown(parent.Controls, target);

#if ROBUST
                Dispose(parent, target);

#endif

                if (parent.MdiParent != null)
                   DrillUp(parent.MdiParent, target);
                else if (parent.Owner != null)
                   DrillUp(parent.Owner, target);
                else
                   DrillUp(parent.ParentForm, target);
             }
          }
       #endregion

       #region Methods - Public

          /// <summary>
          /// Method: Unsubscribe
          /// </summary>
          /// <param name="target"></param>
          /// <param name="disposing"></param>
          /// <remarks>
          /// Unsubscribe should be called whereever OnFormClosing is overrided for a derived Form whenever the
          /// 'disposing' argument is true.
          /// </remarks>
          public static void Unsubscribe(Form target, Boolean disposing)
          {
             if (!disposing)
                return;

             if (!((target.ParentForm != null || target.Owner != null) || target.MdiParent != null))
                throw new InvalidOperationException("The target Form used with Unsubscibe must possess an owner or parent.");

             DrillDown(target.Controls);
             DrillUp(target, target);
          }
       #endregion
    }
}
