namespace DataDynamics.SharpUI.Panels
{
	/// <summary>
	/// The key check of the licence provider. No key of this product is to be had here, and none
	/// is made: every key, the empty one included, is refused, so the evaluation notice stays in
	/// force exactly as GetLicense and LicenseChecker have it.
	/// </summary>
	public partial class DataDynamicsLicenseProvider
	{
		internal static bool IsValidKey(string licenseKey)
		{
			return false;
		}

		private static bool VerifyKey(string licenseKey)
		{
			return IsValidKey(licenseKey);
		}
	}
}
