/*
 * Wraps the btSendSNMPMonitorInfo export of btCommLib.dll in a public static method that returns
 * the native result code unchanged, 0 meaning success.
 */
using System.Runtime.InteropServices;
//---------------------------------------
using Syrivo.LibDef;
//---------------------------------------
namespace Syrivo.CommLib
{
	public class Snmp
	{
		//-------------------------
		// 関数定義
		//-------------------------
		/// <summary>
		/// 監視情報を送信
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btSendSNMPMonitorInfo")]
		private extern static int NATIVE_btSendSNMPMonitorInfo();

		//-------------------------
		// 関数定義(エクスポート)
		//-------------------------
		/// <summary>
		/// 監視情報を送信
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btSendSNMPMonitorInfo()
		{
			int ret = 0;

			// Nothing is passed in, and the native result is returned as is.
			ret = NATIVE_btSendSNMPMonitorInfo();

			return ret;
		}

	}
}
