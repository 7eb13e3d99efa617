/*
 * Detaches a target from an object graph through reflection. It goes through an object's fields
 * and a component's event list. Delegates lose the subscribers bound to the target, collections
 * are cleaned through Collections, and component-valued fields equal to the target are set to
 * null. Event lists are walked through the private linked entries of EventHandlerList, which have
 * head, key, handler and next fields. With a null target, handlers are removed outright and
 * delegates and collections are emptied.
 */
using System;
using System.Collections;
using System.Reflection;
using System.ComponentModel;

namespace MemClean
{
    internal static class Components
    {
        private static Object Invoke(Object target, String name)
        {
            // Calls a public or non-public instance method by name, with no arguments, and returns
            // its result.
            return target.GetType().InvokeMember(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.InvokeMethod, null, target, null);
        }

        private static Object GetValue(Object target, String name, MemberTypes type)
        {
            if (type != MemberTypes.Property && type != MemberTypes.Field) throw new InvalidOperationException("GetValue can only retreive values for Properties or Fields.");

            // Mono names EventHandlerList's private fields with a leading underscore (_head, _handler, ...).
            if (type == MemberTypes.Field && target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic) == null) name = "_" + name;

            // One call serves both kinds of member: the GetProperty or GetField binding flag is
            // chosen from the requested member type.
            return target.GetType().InvokeMember(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | (type == MemberTypes.Property ? BindingFlags.GetProperty : BindingFlags.GetField), null, target, null);
        }

        private static void SetValue(Object target, String name, MemberTypes type, Object value)
        {
            if (type != MemberTypes.Property && type != MemberTypes.Field) throw new InvalidOperationException("SetValue can only retreive values for Properties or Fields.");

            // Mono names EventHandlerList's private fields with a leading underscore (_head, _handler, ...).
            if (type == MemberTypes.Field && target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic) == null) name = "_" + name;

            target.GetType().InvokeMember(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | (type == MemberTypes.Property ? BindingFlags.SetProperty : BindingFlags.SetField), null, target, new object[1] { value });
        }

        private static void Clean(EventHandlerList list, Component parent, Object target)
        {
            Object next, handler;

            if (list != null)
            {
                // The first node of the list's internal chain of entries.
                next = GetValue(list, "head", MemberTypes.Field);

                while (next != null)
                {
                    handler = GetValue(next, "handler", MemberTypes.Field);

                    if (handler != null)
                    {
                        // With no target, the entry's whole delegate is removed under its key.
                        // Otherwise the entry keeps its key and gets back the cleaned delegate,
                        // which may be null.
                        if (target == null) list.RemoveHandler(GetValue(next, "key", MemberTypes.Field), (Delegate)handler);
                        else SetValue(next, "handler", MemberTypes.Field, Delegates.Clean((Delegate)handler, target));
                    }

                    next = GetValue(next, "next", MemberTypes.Field);
                }
            }
        }

        private static void Clean(Object parent, FieldInfo fieldInfo, Object target)
        {
            Object fieldValue = fieldInfo.GetValue(parent);

            // A component field is cleaned first, through its own event list. It is then set to
            // null only if it is the target itself.
            if (fieldValue is Component)
            {
                Clean((Component)fieldValue, target);

                if (fieldValue.Equals(target)) fieldInfo.SetValue(parent, null);
            }
            else
            {
                if (fieldValue is Delegate)
                {
                    fieldInfo.SetValue(parent, Delegates.Clean((Delegate)fieldValue, target));
                }
                else
                {
                    if (fieldValue is ICollection)
                    {
                        Collections.Clean((ICollection)fieldValue, target);
                    }
                    else
                    {
                        // Applies only to static fields, where parent is null, whose name contains
                        // "instance" in any case. The value is followed into its own static and
                        // instance fields. That call passes the value as parent, so the rule does
                        // not repeat past one level.
                        if (fieldValue != null && parent == null && fieldInfo.Name.ToLower().Contains("instance"))
                        {
                            Clean(fieldValue, Members.Find(fieldValue.GetType(), MemberTypes.Field, false), target);
                        }
                    }
                }
            }
        }

        private static void Clean(Object parent, PropertyInfo propertyInfo, Object target)
        {
            // Any failure in reading, cleaning or setting the property is swallowed, so one
            // property cannot stop the rest.
            try
            {
                // Static and non-public flags are passed so the same call reads static properties
                // when parent is null.
                Object propertyValue = propertyInfo.GetValue(parent, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic, null, null, null);

                if (propertyValue is Component)
                {
                    Clean((Component)propertyValue, target);

                    if (propertyValue.Equals(target)) propertyInfo.SetValue(parent, null, null);
                }
                else
                {
                    if (propertyValue is Delegate)
                    {
                        propertyInfo.SetValue(parent, Delegates.Clean((Delegate)propertyValue, target), null);
                    }
                    else
                    {
                        if (propertyValue is ICollection)
                        {
                            Collections.Clean((ICollection)propertyValue, target);
                        }
                        else
                        {
                            if (propertyValue != null && parent == null && propertyInfo.Name.ToLower().Contains("instance"))
                            {
                                Clean(propertyValue, Members.Find(propertyValue.GetType(), false), target);
                            }
                        }
                    }
                }
            }
            catch (Exception) { }
        }

        public static void Clean(Object parent, FieldInfo[] fields, Object target)
        {
            foreach (FieldInfo field in fields)
            {
                Clean(parent, field, target);
            }
        }

        public static void Clean(Component parent, Object target)
        {
            Object events;

            if (parent != null)
            {
                // Events is read by reflection because it is a protected property of Component.
                events = GetValue(parent, "Events", MemberTypes.Property);

                if (events != null)
                {
                    if (events is EventHandlerList) Clean((EventHandlerList)events, parent, target);
                    else
                    {
                        // Some event stores are plain dictionaries, and those are cleaned as
                        // collections.
                        if (events is IDictionary) Collections.Clean((ICollection)events, target);
                    }
                }
            }
        }

        /// <summary>
        /// Dispatches each member by its kind; fields go to the field overload above.
        /// </summary>
        public static void Clean(Object parent, MemberInfo[] members, Object target)
        {
            foreach (MemberInfo member in members)
            {
                switch (member.MemberType)
                {
                    case MemberTypes.Field:
                        Clean(parent, (FieldInfo)member, target);
                        break;
                    case MemberTypes.Property:
                        break;
                }
            }
        }
    }
}
