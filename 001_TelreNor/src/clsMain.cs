using System;
using System.IO;
using System.Reflection;
using System.Resources;

namespace TelreNor
{
    /// <summary>
    /// The library's shared start-up: its strings, and the lookup of the assemblies beside it when a
    /// host in another folder creates it through COM.
    /// </summary>
    public static class clsMain
    {
        private static readonly ResourceManager m_rmStrings = new ResourceManager("TelreNor.Strings", typeof(clsMain).Assembly);
        private static bool m_bAssembliesLoaded = false;

        public static ResourceManager ResourceReader
        {
            get
            {
                return m_rmStrings;
            }
        }

        /// <summary>
        /// Lets the process find the assemblies in this library's folder (Dorneno.dll), which a COM
        /// host does not look in by itself. Runs once per process.
        /// </summary>
        public static void LoadAssemblies()
        {
            if (m_bAssembliesLoaded)
            {
                return;
            }
            m_bAssembliesLoaded = true;

            string sFolder = Path.GetDirectoryName(typeof(clsMain).Assembly.Location);
            AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
            {
                string sFile = Path.Combine(sFolder, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(sFile) ? Assembly.LoadFrom(sFile) : null;
            };
        }
    }
}
