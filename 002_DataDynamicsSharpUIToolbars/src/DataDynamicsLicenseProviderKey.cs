namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The key check of the licence provider. No key of this product is to be had here, and none
	/// is made: every key, the empty one included, is refused, so the evaluation notice stays in
	/// force exactly as GetLicense and the manager's CheckLicense have it.
	/// </summary>
	public partial class DataDynamicsLicenseProvider
	{
		internal static bool ValidateKey(string licenseKey)
		{
			return false;
		}

		internal static bool ValidateLicense(string licenseKey)
		{
			return ValidateKey(licenseKey);
		}
	}
}
