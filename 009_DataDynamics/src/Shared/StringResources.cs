using System.Resources;
using System.Reflection;

namespace DataDynamics.Shared
{
	/// <summary>
	/// This class is used to get the string
	/// from the resource file
	/// </summary>
	internal class StringResources
	{
		private ResourceManager m_sRes;

		public StringResources()
		{
			// Loads strings from the Strings resource embedded in this assembly.
			m_sRes = new ResourceManager("DataDynamics.Shared.Resources.Strings", Assembly.GetExecutingAssembly());
		}

		public string GetString(string name)
		{
			// Returns null when no resource has the name.
			return m_sRes.GetString(name);
		}
	}
}
