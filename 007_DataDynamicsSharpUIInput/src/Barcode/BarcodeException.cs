using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Globalization;
using System.Resources;

namespace Barcode
{
	/// <summary>
	/// バーコード出力時の例外です。
	/// </summary>
	[Serializable]
	internal class BarcodeException : ApplicationException
	{
		/*private*/internal string ErrorMessage;

		/*private*/internal BarcodeErrorCode Code;

		/// <summary>
		/// Leaves Code at its default and ErrorMessage null, so Message returns null for this
		/// constructor.
		/// </summary>
		public BarcodeException()
		{
		}

		/// <summary>
		/// The text passed here goes to the base class and to ErrorMessage, which the overridden
		/// Message returns.
		/// </summary>
		public BarcodeException(string message) : base(message)
		{
			this.ErrorMessage = message;
		}

		/// <summary>
		/// Both the message and the inner exception are passed on to the base class, and the
		/// message is kept in ErrorMessage.
		/// </summary>
		public BarcodeException(string message, Exception innerException) : base(message, innerException)
		{
			this.ErrorMessage = message;
		}

		protected BarcodeException(SerializationInfo info, StreamingContext context)
		{
		}

		/// <summary>
		/// Looks up the code in the Entries table; the first matching entry's text becomes the
		/// message.
		/// </summary>
		public BarcodeException(BarcodeErrorCode code)
		{
			this.Code = code;
			int i = 0;
			for ( ; i < ErrorEntry.Entries.Length; i++ )
			{
				if ( ErrorEntry.Entries[i].Code == code )
					break;
			}
			// The loop stops early only on a match, so an index below the table length means an
			// entry was found.
			if ( i < ErrorEntry.Entries.Length )
			{
				this.ErrorMessage = ErrorEntry.Entries[i].Text;
				return;
			}
			// A code that has no table entry still yields a message made from its enum name.
			this.ErrorMessage = "Error = " + code;
		}

		/// <summary>
		/// The caller's message is used as given and the table is not consulted.
		/// </summary>
		public BarcodeException(BarcodeErrorCode code, string message)
		{
			this.Code = code;
			this.ErrorMessage = message;
		}

		/// <summary>
		/// Every constructor reports ErrorMessage rather than the base class message.
		/// </summary>
		public override string Message
		{
			get { return ErrorMessage; }
		}

		public BarcodeErrorCode ErrorCode
		{
			get { return Code; }
		}

		struct ErrorEntry
		{
			public BarcodeErrorCode Code;
			public string Text;

			public ErrorEntry(BarcodeErrorCode cd)
			{
				this.Code = cd;
				// Builds the text from the numeric code, e.g. code 5 gives "bcd.err.5 Barcode
				// error 5".
				this.Text = "bcd.err." + ((int)cd).ToString(CultureInfo.CurrentCulture) + " " + String.Format("Barcode error {0}", (int)cd);
			}
			public ErrorEntry(BarcodeErrorCode cd,string msg)
			{
				this.Code = cd;
				this.Text = msg;
			}

			/// <summary>
			/// A code listed twice would always resolve to its first entry.
			/// </summary>
			public static ErrorEntry[] Entries = {
									  new ErrorEntry(BarcodeErrorCode.NoData),
									  new ErrorEntry(BarcodeErrorCode.ConvertBitmapError,"ConvertBitmap Error"),
									  new ErrorEntry(BarcodeErrorCode.EmptyValue),
									  new ErrorEntry(BarcodeErrorCode.InvalidValue),
									  new ErrorEntry(BarcodeErrorCode.InvalidCharacter),
									  new ErrorEntry(BarcodeErrorCode.InvalidLength),
									  new ErrorEntry(BarcodeErrorCode.InvalidChecksum),
									  new ErrorEntry(BarcodeErrorCode.UnsupportedFormat),
									  new ErrorEntry(BarcodeErrorCode.InvalidUnit),
									  new ErrorEntry(BarcodeErrorCode.InvalidSymbol),
									  new ErrorEntry(BarcodeErrorCode.InvalidDimension),
									  new ErrorEntry(BarcodeErrorCode.InvalidPosition),
									  new ErrorEntry(BarcodeErrorCode.InvalidColor),
									  new ErrorEntry(BarcodeErrorCode.InvalidFont),
									  new ErrorEntry(BarcodeErrorCode.InvalidOption),
									  new ErrorEntry(BarcodeErrorCode.InvalidState),
									  
									  new ErrorEntry(BarcodeErrorCode.InternalAtolError,"Internal error (ATOL)"),
									  new ErrorEntry(BarcodeErrorCode.InternalPdf417Error,"Internal error (PDF417:CodeConv)")
								  };
		}

		/// <summary>
		/// Value 4 is skipped and the internal codes start at 100, so casting an int to this enum
		/// does not always give a named member.
		/// </summary>
		internal enum BarcodeErrorCode
		{
			/// <summary>
			/// バーコードデータがありません。
			/// </summary>
			NoData = 1,
			/// <summary>
			/// Bitmapの変換に失敗しました。
			/// </summary>
			ConvertBitmapError,
			/// <summary>
			/// 引数の指定が間違っています。
			/// </summary>
			EmptyValue,

			/// <summary>
			/// コードが長すぎます。
			/// </summary>
			InvalidValue = 5,
			/// <summary>
			/// ECIが大きすぎます。
			/// </summary>
			InvalidCharacter,
			/// <summary>
			/// エラーレベルが間違っています。
			/// </summary>
			InvalidLength,
			/// <summary>
			/// [NoCheck] が不正です。
			/// </summary>
			InvalidChecksum,
			/// <summary>
			/// [NoCheck] が中途半端に指定されています。
			/// </summary>
			UnsupportedFormat,
			/// <summary>
			/// [IsStandAlone] ではデータファイルが作成できません。
			/// </summary>
			InvalidUnit,
			/// <summary>
			/// Emergency code の指定が不正です。
			/// </summary>
			InvalidSymbol,

			/// <summary>
			/// 2段書きの時は、PDF417Type は Normal に設定してください。
			/// </summary>
			InvalidDimension,
			/// <summary>
			/// Reverseの時は、PDF417Type は Normal に設定してください。
			/// </summary>
			InvalidPosition,
			/// <summary>
			/// Macroモードでは、PDF417Type は Normal に設定してください。
			/// </summary>
			InvalidColor,

			/// <summary>
			/// 二次元シンボル(MicroPDF417)での [NoCheck] = true は、サポート対象外です。
			/// </summary>
			InvalidFont,
			/// <summary>
			/// 二次元シンボル(MicroPDF417)での [Gs1Data] = true は、サポート対象外です。
			/// </summary>
			InvalidOption,
			/// <summary>
			/// @B@コードは、TestBitmapImage では出力できません。
			/// </summary>
			InvalidState,

			/// <summary>
			/// 内部エラー(ATOLライブラリ内部)
			/// </summary>
			InternalAtolError = 100,
			/// <summary>
			/// 内部エラー(PDF417:CodeConv)
			/// </summary>
			InternalPdf417Error,

			DataTooLong = InvalidLength, Overflow = InvalidLength, InvalidDpi = InvalidValue, InternalError = InternalPdf417Error
		}
	}
}
