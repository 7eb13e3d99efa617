/*
 * Clears static state across loaded assemblies whose full name contains a product name, ignoring
 * case, by running StaticHelpers' full wipe on each qualifying class.
 */
using System;
using System.Reflection;

namespace CleanupHelpers
{
    public static class ProductHelpers
    {
        private static void Cleanup(string name, Assembly[] assemblies, params string[] typeNames)
        {
            // The binary search below needs a sorted array. The sort happens in place, so an array
            // passed by the caller is reordered: {"Cache","App"} becomes {"App","Cache"}.
            Array.Sort (typeNames);
            foreach (Assembly a in assemblies)
            {
                if (a.FullName.ToLower().Contains (name.ToLower ()))
                {
                    foreach (Type t in a.GetTypes())
                    {
                        // Matching uses the simple type name, so same-named classes in different
                        // namespaces are all selected; open generic types are skipped.
                        if ((typeNames.Length == 0 || Array.BinarySearch (typeNames, t.Name) >= 0) &&
                            (t.IsClass && FindHelpers.Find (t, MemberTypes.Field, true) != null) &&
                            !t.ContainsGenericParameters) // TypeNames specified? Only cleanup matches...
                        {
                            StaticHelpers.Cleanup (t);
                        }
                    }
                }
            }
        }

        public static void Cleanup(string productName, params string[] typeNames)
        {
            if (string.IsNullOrEmpty (productName))
                throw new InvalidOperationException ("A valid product name must be specified.");

            Cleanup(productName, AppDomain.CurrentDomain.GetAssemblies(), typeNames);
        }
    }
}
