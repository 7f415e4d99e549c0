/*
 * Declares a managed binding for a COM category-registration interface, nested in a class whose
 * only constructor does nothing.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;

namespace Valsafen.DVDProfilerPlugin
{
    internal class CategoryRegistrar
    {
        public CategoryRegistrar()
        {
        }

        /// <summary>
        /// Members map to COM vtable slots in declaration order after the IUnknown slots, so
        /// reordering or inserting methods would call the wrong native entry.
        /// </summary>
        [ComImport]
        [GuidAttribute("0002E012-0000-0000-C000-000000000046")]
        [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        internal interface ICatRegister
        {

            void RegisterCategories(int cCategories, IntPtr rgCategoryInfo);

            void UnRegisterCategories(int cCategories, IntPtr rgcatid);

            /// <summary>
            /// The GUID array is passed without its length, so cCategories is what gives the native
            /// side its count.
            /// </summary>
            void RegisterClassImplCategories([In] ref Guid rclsid, int cCategories, [MarshalAs(UnmanagedType.LPArray), In] Guid[] rgcatid);

            void UnRegisterClassImplCategories([In] ref Guid rclsid, int cCategories, [MarshalAs(UnmanagedType.LPArray), In] Guid[] rgcatid);

            void RegisterClassReqCategories([In] ref Guid rclsid, int cCategories, [MarshalAs(UnmanagedType.LPArray), In] Guid[] rgcatid);

            void UnRegisterClassReqCategories([In] ref Guid rclsid, int cCategories, [MarshalAs(UnmanagedType.LPArray), In] Guid[] rgcatid);
        }
    }
}
