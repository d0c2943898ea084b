/*
 * Named integer status codes that the XPThemes drawing methods return, with S_OK meaning success.
 */
namespace DataDynamics.Shared.Native
{
	public class HRESULT
	{
		public const int S_OK = 0;
		public const int E_UNEXPECTED = -2147418113;
		public const int E_NOTIMPL = -2147467263;
		public const int E_OUTOFMEMORY = -2147024882;
		public const int E_INVALIDARG = -2147024809;
	}
}
