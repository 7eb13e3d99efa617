/*
 * Strips event handlers and other references to a target from components and from the fields and
 * properties of arbitrary objects, using reflection to reach non-public members. Field and
 * property values are sorted by kind: components have their internal event list cleaned, delegates
 * are rebuilt without the target's handlers, and collections go to CollectionHelpers. A null
 * target means remove everything rather than only what points at the target. Static members are
 * handled by passing a null parent, which also enables descending into objects held by static
 * members whose name contains "instance".
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Windows.Forms;
using System.Reflection;

namespace CleanupHelpers
{
    internal static class ComponentHelpers
    {
        private static object Invoke (object target, string name)
        {
            return target.GetType().InvokeMember (name,
                                                  BindingFlags.InvokeMethod |
                                                  BindingFlags.Public |
                                                  BindingFlags.NonPublic |
                                                  BindingFlags.Instance,
                                                  null,
                                                  target,
                                                  null);
        }


        /// <summary>
        /// Reads a named instance field or property of any visibility through InvokeMember; any
        /// other member kind is rejected with InvalidOperationException before a lookup is made.
        /// </summary>
        private static object GetValue (object target, string name, MemberTypes type)
        {
            if (type != MemberTypes.Property && type != MemberTypes.Field)
                throw new InvalidOperationException ("GetValue can only retreive values for Properties or Fields.");
            // Mono names EventHandlerList's private fields with a leading underscore (_head, _handler, ...).
            if (type == MemberTypes.Field &&
                target.GetType().GetField (name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance) == null)
                name = "_" + name;
            return target.GetType().InvokeMember (name,
                                                 BindingFlags.NonPublic |
                                                 BindingFlags.Public |
                                                 BindingFlags.Instance |
                                                 (type == MemberTypes.Property ? BindingFlags.GetProperty : BindingFlags.GetField),
                                                 null,
                                                 target,
                                                 null);
        }

        /// <summary>
        /// Writes a named instance field or property of any visibility, applying the same
        /// field-name fallback as GetValue before the write.
        /// </summary>
        private static void SetValue (object target, string name, MemberTypes type, object value)
        {
            if (type != MemberTypes.Property && type != MemberTypes.Field)
                throw new InvalidOperationException ("SetValue can only retreive values for Properties or Fields.");

            // Mono names EventHandlerList's private fields with a leading underscore (_head, _handler, ...).
            if (type == MemberTypes.Field &&
                target.GetType().GetField (name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance) == null)
                name = "_" + name;

            target.GetType().InvokeMember (name,
                                          BindingFlags.NonPublic |
                                          BindingFlags.Public |
                                          BindingFlags.Instance |
                                          (type == MemberTypes.Property ? BindingFlags.SetProperty : BindingFlags.SetField),
                                          null,
                                          target,
                                          new object[] { value });
        }

        /// <summary>
        /// Walks the component's event list as a chain of nodes through their private head, next,
        /// handler and key fields. With no target, each node's handler is removed through
        /// RemoveHandler under its own key. Otherwise the node's handler is replaced by Unhook's
        /// result, which is null once every handler belonged to the target.
        /// </summary>
        private static void Cleanup (EventHandlerList list, Component parent, object target)
        {
            if (list != null)
            {
                object node = GetValue (list, "head", MemberTypes.Field);
                object eventHandler;
                while (node != null)
                {
                    eventHandler = GetValue (node, "handler", MemberTypes.Field);
                    if (eventHandler != null)
                    {
                        if (target == null)
                            list.RemoveHandler (GetValue (node, "key", MemberTypes.Field), (Delegate) eventHandler);
                        else
                            SetValue (node, "handler", MemberTypes.Field, DelegateHelpers.Unhook ((Delegate) eventHandler, target));
                    }
                    node = GetValue (node, "next", MemberTypes.Field);
                }
            }
        }

        /// <summary>
        /// A null parent reads a static field. Components are cleaned of the target's handlers and
        /// the field is cleared if it holds the target itself; delegates are rewritten without the
        /// target's handlers; collections are purged.
        /// </summary>
        private static void Cleanup(object parent, FieldInfo fieldInfo, object target)
        {
            object value = fieldInfo.GetValue(parent);
            if (value is Component)
            {
                Cleanup ((Component) value, target);
                if (value.Equals(target))
                    fieldInfo.SetValue(parent, null);
            }
            else if (value is Delegate)
            {
                fieldInfo.SetValue(parent, DelegateHelpers.Unhook ((Delegate) value, target));
            }
            else if (value is ICollection)
            {
                CollectionHelpers.Cleanup ((ICollection) value, target);
            }
            else if (value != null && parent == null && (fieldInfo.Name.ToLower().Contains ("instance")))
            {
                // Reached only for static fields whose name contains "instance" in any case, such
                // as a static _Instance holding an ordinary object; that object's own instance and
                // static fields are then cleaned in turn, with the object as parent.
                Cleanup(value, value.GetType().GetFields(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static), target);
            }

        }

        private static void Cleanup(object parent, PropertyInfo propertyInfo, object target)
        {
            // Same dispatch as the field overload. Any exception from reading or writing is
            // swallowed so the property is skipped, for example an indexed property read without
            // index values, or a property with no setter that would need clearing.
            try
            {
                object value = propertyInfo.GetValue(parent, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static, null, null, null);
                if (value is Component)
                {
                    Cleanup((Component) value, target);
                    if (value.Equals(target))
                        propertyInfo.SetValue(parent, null, null);
                }
                else if (value is Delegate)
                {
                    propertyInfo.SetValue(parent, DelegateHelpers.Unhook((Delegate) value, target), null);
                }
                else if (value is ICollection)
                {
                    CollectionHelpers.Cleanup((ICollection) value, target);
                }
                else if (value != null && parent == null && (propertyInfo.Name.ToLower().Contains("instance")))
                {
                    Cleanup(value, value.GetType().GetFields(BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic), target);
                }
            }
            catch (Exception) { }
        }

        public static void Cleanup(object parent, FieldInfo[] fields, object target)
        {
            foreach (FieldInfo fieldInfo in fields)
            {
                Cleanup(parent, fieldInfo, target);
            }
        }

        /// <summary>
        /// Only fields and readable properties are visited; methods, events and other member kinds
        /// in the array are ignored.
        /// </summary>
        public static void Cleanup(object parent, MemberInfo[] members, object target)
        {
            foreach (MemberInfo member in members)
            {
                switch (member.MemberType)
                {
                    case MemberTypes.Field:
                        Cleanup(parent, (FieldInfo) member, target);
                        break;
                    case MemberTypes.Property:
                        if (((PropertyInfo) member).CanRead)
                            Cleanup(parent, (PropertyInfo) member, target);
                        break;
                }
            }
        }

        /// <summary>
        /// Reads the protected Events property through reflection. An EventHandlerList is walked
        /// node by node, while a dictionary-shaped store is cleaned as a collection.
        /// </summary>
        public static void Cleanup (Component parent, object target)
        {
            if (parent != null)
            {
                object eventsValue = GetValue (parent, "Events", MemberTypes.Property);
                if (eventsValue != null)
                {
                    if (eventsValue is EventHandlerList) Cleanup ((EventHandlerList) eventsValue, parent, target);
                    else if (eventsValue is IDictionary)
                        CollectionHelpers.Cleanup ((ICollection) eventsValue, target);
                }
            }
        }
    }
}
