/*
 * Type helpers: overload resolution picks the Nullable<T> overload for nullable value-type
 * arguments, returning boxed true, else false; InterfaceImplementsInterface checks whether T
 * implements Y.
 */
using System.Linq;
using Microsoft.VisualBasic;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    public static class GenericUtils
    {
        public static object IsNullable<T>(T type)
        {
            return false;
        }

        public static object IsNullable<T>(T? type) where T : struct
        {
            return true;
        }
        public static bool InterfaceImplementsInterface<T, Y>()
        {
            return typeof(T).GetInterfaces().Any(c => c == typeof(Y));
        }

    }
}
