/*
 * Implements the component license check for this library, with a branch for design time and one
 * for runtime. At design time the key is read from a registry subkey under
 * HKEY_CLASSES_ROOT\Licenses named by the provider's GUID. If VerifyKey accepts it, the key is
 * saved into the license context. At runtime only that saved key is checked. The two Unicode
 * helpers convert between strings and UTF-16 byte arrays.
 */
using System;
using System.ComponentModel;
using Microsoft.Win32;
using System.Resources;
using System.Text;

namespace DataDynamics.SharpUI.Panels
{
	public partial class DataDynamicsLicenseProvider : LicenseProvider
	{
        /// <summary>
        /// Its string form names the subkey under the Licenses key whose default value holds the
        /// design-time key.
        /// </summary>
        private readonly Guid m_LicenseGUID;

        /// <summary>
        /// No path returns null. A key that is missing or fails VerifyKey yields a license with an
        /// empty key, and allowExceptions is not read.
        /// </summary>
        public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
        {
			string sLicenseKey;
			// Null when the Licenses key does not exist, which the design-time branch checks
			// before opening the subkey.
			RegistryKey list = Registry.ClassesRoot.OpenSubKey("Licenses");

            if (context.UsageMode == LicenseUsageMode.Designtime)
            {
                RegistryKey subKey = list == null ? null : list.OpenSubKey(m_LicenseGUID.ToString());

                if (subKey == null) {
                    return new RegistryKeyLicense(this, "");
                }

                // GetValue(null) reads the subkey's default, unnamed value.
                sLicenseKey = (string)subKey.GetValue(null);
                if (!VerifyKey(sLicenseKey)) {
                    return new RegistryKeyLicense(this, "");
                }

                // Saving the key in the context is what lets the runtime branch below find it
                // through GetSavedLicenseKey.
                context.SetSavedLicenseKey(type, sLicenseKey);
                LicenseChecker.EvaluationShown = true;
                return new RegistryKeyLicense(this, sLicenseKey);
            }

            // On this path the key saved into the context at design time is checked, and the
            // registry value is not consulted.
            sLicenseKey = context.GetSavedLicenseKey(type, null);
            if (VerifyKey(sLicenseKey))
            {
                LicenseChecker.EvaluationShown = true;
                return new SavedKeyLicense(this, sLicenseKey);
            }

		    return new SavedKeyLicense(this, String.Empty);
		}
        /// <summary>
        /// Returned on the runtime path. It only holds the key, and Dispose drops its references.
        /// </summary>
        private class SavedKeyLicense : License
        {
            private DataDynamicsLicenseProvider m_owner;
            private string m_strLicenseKey;

            public SavedKeyLicense(DataDynamicsLicenseProvider obj, string strLicenseKey)
            {
                m_owner = obj;
                m_strLicenseKey = strLicenseKey;
            }

            public override string LicenseKey
            {
                get { return m_strLicenseKey; }
            }

            public override void Dispose()
            {
                m_owner = null;
                m_strLicenseKey = null;
            }
        }

        /// <summary>
        /// Same shape as SavedKeyLicense, but returned on the design-time path.
        /// </summary>
        private class RegistryKeyLicense : License
        {
            private DataDynamicsLicenseProvider m_owner;
            private string m_strLicenseKey;

            public RegistryKeyLicense(DataDynamicsLicenseProvider owner, string strLicenseKey)
            {
                m_owner = owner;
                m_strLicenseKey = strLicenseKey;
            }

            public override string LicenseKey
            {
                get { return m_strLicenseKey; }
            }

            public override void Dispose()
            {
                m_owner = null;
                m_strLicenseKey = null;
            }
        }
        #region Helper functions
        /// <summary>
        /// Produces UTF-16 little-endian bytes, two per char, with no byte order mark. For example,
        /// "AB" gives 41 00 42 00, and an empty string gives an empty array. The byte count is
        /// taken first so the array is sized exactly.
        /// </summary>
        internal static byte[] EncodeUnicode(string s)
        {
            char[] chars=s.ToCharArray();
            Encoding enc=new UnicodeEncoding();
            Encoder encoder = enc.GetEncoder(); 
            int charCount = chars.GetUpperBound(0) + 1; 
            checked
            {
                int byteCount = (int)encoder.GetByteCount(chars,0,charCount,false);
                byte[] bytes = new byte[byteCount]; 
                encoder.GetBytes(chars,0,charCount,bytes,0,true); 
                return(bytes);
            }
        }
        /// <summary>
        /// Inverse of EncodeUnicode. GetCharCount sizes the char array before decoding, so 41 00 42
        /// 00 becomes "AB".
        /// </summary>
        internal static string DecodeUnicode(byte[] bytes)
        {
            Encoding enc=new UnicodeEncoding();
            Decoder decoder = enc.GetDecoder();
            int byteCount = bytes.GetUpperBound(0)+1;
            int charCount = decoder.GetCharCount(bytes,0,byteCount); 
            checked
            {
                char[] chars = new char[charCount]; 
                decoder.GetChars(bytes,0,byteCount,chars,0); 
                return new string(chars);
            }
        }
        #endregion
    }
}
