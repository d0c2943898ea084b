/*
 * Grants component licenses from the registry at design time and from the key saved in the license
 * context at run time. GetLicense looks under HKEY_CLASSES_ROOT\Licenses for a subkey named by
 * ProductKeyOID and checks its default value with ValidateKey. A key that passes is saved in the
 * context and returned, and UiToolbarManager.evaluationFormShown is set. Otherwise the license
 * carries an empty key. ToUnicodeBytes and FromUnicodeBytes convert between strings and UTF-16
 * bytes.
 */
using System;
using System.Text;
using System.ComponentModel;
using Microsoft.Win32;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// Licensing code.
	/// </summary>
	public partial class DataDynamicsLicenseProvider : LicenseProvider 
	{
		/// <summary>
		/// Its Guid.ToString form is the name of the product's subkey under Licenses.
		/// </summary>
		readonly Guid ProductKeyOID = new Guid("16CF7907-5E19-4D0F-AF79-5C6B14A04005");
		public override License GetLicense(
			LicenseContext context, 
			Type type, 
			object instance, 
			bool allowExceptions) 
		{ 
			string strLicenseKey;

			RegistryKey keyLic = Registry.ClassesRoot.OpenSubKey("Licenses");
			if ( context.UsageMode == LicenseUsageMode.Designtime)
			{
				RegistryKey productLic = keyLic == null ? null : keyLic.OpenSubKey(ProductKeyOID.ToString());
				if( productLic == null)
				{
					// Failure returns a license with an empty key instead of throwing;
					// allowExceptions is never consulted.
					return new DesignTimeLicense(this, "");
				}

				strLicenseKey = (string)productLic.GetValue(null);

				if (!ValidateKey(strLicenseKey))
				{
					return new DesignTimeLicense(this, "");
				}

				// Saving the key here is what lets the run-time branch below read it back through
				// GetSavedLicenseKey.
				context.SetSavedLicenseKey(type, strLicenseKey);

				UiToolbarManager.evaluationFormShown = true;

				return new DesignTimeLicense(this, strLicenseKey);
			}

			// at run time, get the license key from the context
			strLicenseKey = context.GetSavedLicenseKey(type, null);
			if (ValidateKey(strLicenseKey))
			{
				UiToolbarManager.evaluationFormShown = true;
				return new RuntimeLicense(this, strLicenseKey);
			}

			return new RuntimeLicense(this, "");
		} 

		internal static byte [] ToUnicodeBytes(string s)
		{
			char[] charArray = s.ToCharArray();
			// UnicodeEncoding is UTF-16 little-endian and the encoder writes no byte order mark,
			// so "abc" yields six bytes.
			UnicodeEncoding utf8 = new UnicodeEncoding();
			Encoder encod = utf8.GetEncoder();
			int charArrayCount = charArray.GetUpperBound(0) + 1;
			int count = encod.GetByteCount(charArray, 0, charArrayCount, false);
			byte[] byteArray = new byte[count];
			encod.GetBytes(charArray, 0, charArrayCount, byteArray, 0, true);
			return byteArray;
		}

		internal static String FromUnicodeBytes(byte[] bytes)
		{
			UnicodeEncoding utf8 = new UnicodeEncoding();
			Decoder decoder = utf8.GetDecoder();
			int bytesCount = bytes.GetUpperBound(0) + 1;
			int charCount = decoder.GetCharCount(bytes, 0, bytesCount);
			char[]charArray = new char[charCount];
			decoder.GetChars(bytes, 0, bytesCount, charArray, 0);
			return new String(charArray);
		}

		private class RuntimeLicense :License 
		{ 
			private DataDynamicsLicenseProvider owner;
			private string key;
			public RuntimeLicense(DataDynamicsLicenseProvider obj, string strLicenseKey)
			{
				owner = obj;
				key = strLicenseKey;
			}

			public override string LicenseKey
			{
				get {return key;}
			}

			public override void Dispose() 
			{ 
				owner = null;
				key = null;
			} 
		} 

		private class DesignTimeLicense : License
		{
			private DataDynamicsLicenseProvider owner;
			private string key;
			public DesignTimeLicense(DataDynamicsLicenseProvider owner, string strLicenseKey)
			{
				this.owner = owner;
				key = strLicenseKey;
			}

			public override string LicenseKey
			{
				get {return key;}
			}

			public override void Dispose() 
			{ 
				owner = null;
				key = null;
			} 
		} 
	}
}
