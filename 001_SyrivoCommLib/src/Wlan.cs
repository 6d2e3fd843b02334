/*
 * Gives managed callers the wireless LAN functions of btCommLib.dll: MAC address lookup, open and
 * close, status, signal level, and property get and set. Each public method forwards to a private
 * DllImport declaration and returns the native code unchanged, 0 meaning success. Only
 * btWLANGetMacAddr reshapes data, copying the address out through a temporary StringBuilder;
 * property values travel as raw IntPtr blocks owned by the caller. The class has no fields, so
 * nothing here records whether btWLANOpen has been called before the other functions.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
//---------------------------------------
using Syrivo.LibDef;
//---------------------------------------
namespace Syrivo.CommLib
{
	public class Wlan
	{
		//-------------------------
		// 関数定義
		//-------------------------
		/// <summary>
		/// MACアドレスを取得
		/// </summary>
		/// <param name="addr">MACアドレス文字列</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btWLANGetMacAddr")]
		private extern static int NATIVE_btWLANGetMacAddr(StringBuilder addr);
		//-------------------------
		/// <summary>
		/// WLAN管理モジュールをオープン
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btWLANOpen")]
		private extern static int NATIVE_btWLANOpen();
		//-------------------------
		/// <summary>
		/// WLAN管理モジュールをクローズ
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi,CharSet = CharSet.Unicode, EntryPoint = "btWLANClose")]
		private extern static int NATIVE_btWLANClose();
		//-------------------------
		/// <summary>
		/// WLAN状態取得
		/// </summary>
		/// <param name="status">WLAN状態値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btWLANGetStatus")]
		private extern static int NATIVE_btWLANGetStatus(ref UInt32 status);
		//-------------------------
		/// <summary>
		/// 電波強度取得
		/// </summary>
		/// <param name="type">電波強度値を取得する種別ID</param>
		/// <param name="value">電波強度値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btWLANGetSignalLevel")]
		private extern static int NATIVE_btWLANGetSignalLevel(UInt32 type, ref UInt32 value);
		//-------------------------
		/// <summary>
		/// プロパティ設定
		/// </summary>
		/// <param name="id">プロパティ種別ID</param>
		/// <param name="value">プロパティ値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btWLANSetProperty")]
		private extern static int NATIVE_btWLANSetProperty(UInt32 id, IntPtr value);
		//-------------------------
		/// <summary>
		/// プロパティー取得
		/// </summary>
		/// <param name="id">プロパティ種別ID</param>
		/// <param name="value">プロパティ値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btWLANGetProperty")]
		private extern static int NATIVE_btWLANGetProperty(UInt32 id, IntPtr value);
		//-------------------------
		// 関数定義(エクスポート)
		//-------------------------
		/// <summary>
		/// MACアドレスを取得
		/// </summary>
		/// <param name="addr">MACアドレス文字列</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANGetMacAddr(StringBuilder addr)
		{
			int ret = 0;

			// 入力チェック
			if(addr==null)
			{
				// A null addr reaches the native call as a null pointer and no copy follows.
				ret = NATIVE_btWLANGetMacAddr(addr);
			}
			else
			{
				// 文字列結合
				StringBuilder addr_int = new StringBuilder("",addr.Capacity +1);

				// The native side writes the address into a temporary one character larger than
				// addr's capacity, so a capacity of 17 gives a buffer of 18.
				ret = NATIVE_btWLANGetMacAddr(addr_int);

				// 文字列クリア後、文字列を設定
				addr.Length = 0;
				// addr is cleared and refilled whatever ret is, so after a failure it holds only
				// what the temporary received.
				addr.Insert(0, addr_int.ToString());

			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// WLAN管理モジュールをオープン
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANOpen()
		{
			int ret = 0;

			// No open count is kept in this wrapper, so each call, including a repeated one, goes
			// to the native side.
			ret = NATIVE_btWLANOpen();

			return ret;
		}
		//-------------------------
		/// <summary>
		/// WLAN管理モジュールをクローズ
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANClose()
		{
			int ret = 0;

			// Forwards straight to the native close, even if btWLANOpen was never called here or
			// returned nonzero.
			ret = NATIVE_btWLANClose();

			return ret;
		}
		//-------------------------
		/// <summary>
		/// WLAN状態取得
		/// </summary>
		/// <param name="status">WLAN状態値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANGetStatus(ref UInt32 status)
		{
			int ret = 0;

			// status is passed as a pointer to the caller's variable and returned without a check
			// of ret.
			ret = NATIVE_btWLANGetStatus(ref status);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// 電波強度取得
		/// </summary>
		/// <param name="type">電波強度値を取得する種別ID</param>
		/// <param name="value">電波強度値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANGetSignalLevel(UInt32 type, ref UInt32 value)
		{
			int ret = 0;

			// type selects which measurement the native side reports into value; it is passed
			// unchanged.
			ret = NATIVE_btWLANGetSignalLevel(type, ref value);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// プロパティ設定
		/// </summary>
		/// <param name="id">プロパティ種別ID</param>
		/// <param name="value">プロパティ値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANSetProperty(UInt32 id, IntPtr value)
		{
			int ret = 0;

			// value is an unmanaged pointer whose layout depends on id; the caller allocates and
			// frees it, and it is not read or copied here.
			ret = NATIVE_btWLANSetProperty(id, value);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// プロパティー取得
		/// </summary>
		/// <param name="id">プロパティ種別ID</param>
		/// <param name="value">プロパティ値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btWLANGetProperty(UInt32 id, IntPtr value)
		{
			int ret = 0;

			// The native side writes the property into the caller's block at value, which must be
			// large enough for the kind that id selects.
			ret = NATIVE_btWLANGetProperty(id, value);

			return ret;
		}
	}
}
