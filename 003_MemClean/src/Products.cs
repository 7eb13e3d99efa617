/*
 * Empties the static fields of classes found in every loaded assembly whose full name contains the
 * company name, ignoring case. The classes can be limited to the given simple type names. Each
 * matching type goes to Statics.Clean with no target.
 */
using System;
using System.Reflection;

namespace MemClean
{
    public static class Products
    {
        private static void Clean(String companyName, Assembly[] assemblies, params String[] typeNames)
        {
            // Sorting lets BinarySearch below use the same default string comparer. Note that this
            // sorts the caller's array in place.
            Array.Sort(typeNames);

            foreach (Assembly asm in assemblies)
            {
                if (asm.FullName.ToLower().Contains(companyName.ToLower()))
                {
                    foreach (Type type in asm.GetTypes())
                    {
                        // An empty name list selects every class. Open generic types are excluded,
                        // since their static fields cannot be read without type arguments.
                        if ((typeNames.Length == 0 || Array.BinarySearch(typeNames, type.Name) >= 0) && type.IsClass && !type.ContainsGenericParameters && Members.Find(type, MemberTypes.Field, true) != null)
                        {
                            Statics.Clean(type);
                        }
                    }
                }
            }
        }

        public static void Clean(String companyName, params String[] typeNames)
        {
            if (String.IsNullOrEmpty(companyName)) throw new InvalidOperationException("A valid company name must be specified.");

            Clean(companyName, AppDomain.CurrentDomain.GetAssemblies(), typeNames);
        }
    }
}
