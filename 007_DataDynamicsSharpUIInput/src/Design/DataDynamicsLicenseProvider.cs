using System;
using System.ComponentModel;
using Microsoft.Win32;
using System.Security.Cryptography;
using System.Text;



namespace DataDynamics.SharpUI.Input.Design
{
	/// <summary>
	/// This class is used to validate licenses for the components.
	/// </summary>
	public partial class DataDynamicsLicenseProvider : LicenseProvider
	{
		readonly Guid guid;

		/// <summary>
		/// Gets the license.
		/// </summary>
		/// <param name="context">The <see cref="LicenseContext"/></param>
		/// <param name="type">The type</param>
		/// <param name="instance"></param>
		/// <param name="allowExceptions">True to allow exceptions; false if not</param>
		/// <returns>The <see cref="License"/> for the component.</returns>
		public override License GetLicense(LicenseContext context, Type type,	object instance, bool allowExceptions)
		{
			RegistryKey localKey, key;
			string strLicenseKey;
			// Keys are looked up under HKEY_CLASSES_ROOT\Licenses, in a subkey named by the
			// provider GUID.
			localKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Licenses");
			if ( context.UsageMode == LicenseUsageMode.Designtime ) // 如果是设计态，则返回 License 
			{ 
				key=localKey.OpenSubKey(guid.ToString());
				if(key==null)
				{
					// With no registry entry, design time still gets a license, but with an empty
					// key.
					return new DesignTimeLicense(this, "");
				}
				else
				{
					strLicenseKey = (string)key.GetValue(null);
					if(this.ValidateLicense(strLicenseKey))
					{
						// A valid design-time key is saved into the context so a runtime build can
						// read it back from GetSavedLicenseKey.
						context.SetSavedLicenseKey(type, strLicenseKey);
						FormHelper.EvaluationShown = true;
						return new DesignTimeLicense(this, strLicenseKey);
					}
					else
					{
						return new DesignTimeLicense(this, "");
					}
				}
			}
			else
			{
				//if 是运行态，则从context中获取序列号 
				strLicenseKey = context.GetSavedLicenseKey(type, null);
				if ( this.ValidateLicense(strLicenseKey) )
				{
					FormHelper.EvaluationShown = true;
					return new RuntimeLicense(this, strLicenseKey);
				}
				else
				{
					// An invalid key still yields a license with an empty key, so construction
					// does not fail here.
					return new RuntimeLicense(this, "");
				}
			}	
		}
		/// <summary>
		/// License returned at design time.
		/// </summary>
		private class  DesignTimeLicense : License
		{
			private DataDynamicsLicenseProvider owner; 
			private string key; 
			public DesignTimeLicense(DataDynamicsLicenseProvider owner, string strLicenseKey)
			{
				this.owner = owner; 
				key = strLicenseKey; 
			} 
			public override string LicenseKey 
			{	get { return key; } 
			}  
			/// <summary>
			/// Dispose only drops the references. Nothing else is freed.
			/// </summary>
			public override void Dispose() 
			{ 
				owner = null; 
				key = null; 
			}  
		}
		private class  RuntimeLicense : License
		{
			private DataDynamicsLicenseProvider owner; 
			private string key; 
			public RuntimeLicense(DataDynamicsLicenseProvider owner, string strLicenseKey)
			{
				this.owner = owner; 
				key = strLicenseKey; 
			} 
			public override string LicenseKey 
			{	get { return key; } 
			}  
			public override void Dispose() 
			{ 
				owner = null; 
				key = null; 
			}  
		}
		/// <summary>
		/// Tells whether a licence key unlocks the controls. This build holds no licence key, so
		/// every key, the empty one included, is refused and the controls run as an evaluation.
		/// </summary>
		internal static bool IsValidLicenseKey(string key)
		{
			return false;
		}

		private bool ValidateLicense(string key)
		{
			return IsValidLicenseKey(key);
		}

		internal static byte[] EncodeToBytes(string s)
		{
			char[] charArray = s.ToCharArray(); 
			UnicodeEncoding unicodeEncoding = new UnicodeEncoding(); 
			Encoder currentEncoding = unicodeEncoding.GetEncoder(); 
			// The count covers the whole array: upper bound plus one.
			int intUpperBound = charArray.GetUpperBound(0) + 1; 
			int intByteCount = (int)currentEncoding.GetByteCount(charArray, 0, intUpperBound, false); 
			byte[] bytes = new byte[intByteCount]; 
			// flush is true so the encoder emits everything. Output is UTF-16 little-endian, two
			// bytes per char.
			currentEncoding.GetBytes(charArray, 0, intUpperBound, bytes, 0, true); 
			return bytes; 
		}
		internal static string DecodeFromBytes(byte[] bytes)
		{
			UnicodeEncoding unicodeEncoding = new UnicodeEncoding();
			Decoder currentEncoding = unicodeEncoding.GetDecoder(); 
			int intUpperBound = bytes.GetUpperBound(0) + 1; 
			// Decoding uses UTF-16 to match EncodeToBytes.
			int intCharCount = (int)currentEncoding.GetCharCount(bytes, 0, intUpperBound); 
			char[] charArray = new char[intCharCount]; 
			currentEncoding.GetChars(bytes, 0, intUpperBound, charArray, 0); 
			return new string(charArray); 
		}
	}
}
