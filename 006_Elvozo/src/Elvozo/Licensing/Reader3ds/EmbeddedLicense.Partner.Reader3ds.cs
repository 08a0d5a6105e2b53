/*
 * Holds an assembly and a key string in static fields that the whole process shares. The accessors
 * only store and return them, with no checks, so any caller can replace either value at any time.
 */
using System.Reflection;

namespace Elvozo.Licensing.Reader3ds
{
    public static class LicenseHelper
    {
        private static Assembly _embeddedLicenseAssembly;
        private static string _applicationLicenseKey;

        /// <summary>
        /// EmbeddedLicenseAssemblyClass
        /// </summary>
        public static Assembly EmbeddedLicenseAssembly
        {
            get { return _embeddedLicenseAssembly; }
            set { _embeddedLicenseAssembly = value; }
        }


        /// <summary>
        /// ApplicationLicenseKey
        /// </summary>
        public static string ApplicationLicenseKey
        {
            get { return _applicationLicenseKey; }
            set { _applicationLicenseKey = value; }
        }
    }
}
