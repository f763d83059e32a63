/*
 * Searches assemblies in the order ProgramAssemblies gives, first those already loaded and then
 * those found in the base folder. It returns the first class that matches, or null when none does.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace DalleTia.Interfaces
{
    /// <summary>
    /// Finds the class registered under a ProgID as this machine's CreateObject does: a class of the
    /// program's assemblies (those loaded and those beside it) whose ProgId attribute, or else whose
    /// full name, is the ProgID.
    /// </summary>
    public static class ProgIdLookup
    {
        public static Type Find(string progId)
        {
            foreach (Assembly assembly in ProgramAssemblies())
            {
                Type[] types;
                try
                {
                    types = assembly.GetTypes();
                }
                catch (ReflectionTypeLoadException e)
                {
                    // An assembly that loads only in part still offers the types that did load,
                    // and the entries that failed are null.
                    types = e.Types.Where(t => t != null).ToArray();
                }
                foreach (Type type in types)
                {
                    ProgIdAttribute attribute = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute));
                    // A ProgId attribute takes precedence: a class that carries one matches only
                    // on its attribute value, never on its full name. Both comparisons are
                    // case-sensitive.
                    if (type.IsClass && (attribute != null ? attribute.Value == progId : type.FullName == progId))
                    {
                        return type;
                    }
                }
            }
            return null;
        }

        static IEnumerable<Assembly> ProgramAssemblies()
        {
            List<Assembly> assemblies = AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic).ToList();
            // Simple names already loaded are recorded, so a folder file with the same simple name
            // is not loaded a second time.
            HashSet<string> names = new HashSet<string>(assemblies.Select(a => a.GetName().Name));
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            foreach (string file in Directory.GetFiles(folder, "*.dll").Concat(Directory.GetFiles(folder, "*.exe")))
            {
                try
                {
                    // Files that are not .NET assemblies, or that cannot be loaded, throw and are
                    // passed over by the empty catch.
                    AssemblyName name = AssemblyName.GetAssemblyName(file);
                    if (names.Add(name.Name))
                    {
                        assemblies.Add(Assembly.Load(name));
                    }
                }
                catch (Exception)
                {
                }
            }
            return assemblies;
        }
    }
}
