/*
 * Looks up localized strings by name and returns a caller-supplied default when the lookup gives
 * null or an empty string. The main ResourceManager is built on first read of Resources over the
 * executing assembly's resources, and the setter can replace it. Both lookup methods lock on that
 * same manager instance.
 */
using System.Resources;
using System.Reflection;

namespace Localization
{
	internal class ResourceStrings 
    {
        private static System.Resources.ResourceManager resources;
        private static System.Resources.ResourceManager fallbackResources;

        internal static System.Resources.ResourceManager Resources
        {
            get
            {
                // Built once and then reused; assigning null through the setter makes the next
                // read build a fresh manager.
                if (resources == null)
                {
                    resources = new System.Resources.ResourceManager("DataDynamics.SharpUI.Toolbars.Strings", System.Reflection.Assembly.GetExecutingAssembly());
                }
                return resources;
            }
            set { resources = value; }
        }

        internal static string GetStringOrDefault(string resourceName, string defaultValue)
        {
            // Locking on the shared manager serializes lookups made through these helpers.
            lock (Resources)
            {
                string returnValue = Resources.GetString(resourceName);
                // An empty resource value counts as missing, so GetStringOrDefault("X", "Save")
                // returns "Save" whether the entry is absent or empty.
                if (returnValue == null || returnValue.Length == 0)
                {
                    returnValue = defaultValue;
                }
                return returnValue;
            }
        }

        internal static string GetFallbackStringOrDefault(string resourceName, string defaultValue)
        {
            lock (Resources)
            {
                string returnValue = fallbackResources.GetString(resourceName);
                if (returnValue == null || returnValue.Length == 0)
                {
                    returnValue = defaultValue;
                }
                return returnValue;
            }
        }
	}
}
