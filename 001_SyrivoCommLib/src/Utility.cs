/*
 * Reports version information and reads or changes network adapter settings on the terminal.
 * btGetCommLibCoreVersion asks btCommLib.dll for the native core version and copies it into the
 * caller's StringBuilder through a temporary buffer, while btGetCommLibWrapVersion calls no native
 * code and reports the version of the managed assembly containing this class. The adapter methods
 * pass their IntPtr straight to the native functions, so the caller allocates, fills or reads, and
 * frees the memory behind it.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.InteropServices;
//---------------------------------------
using Syrivo.LibDef;
//---------------------------------------
namespace Syrivo.CommLib
{
	public class Utility
	{
		//-------------------------
		// 関数定義
		//-------------------------
		/// <summary>
		/// 端末機のライブラリコアのバージョンを取得
		/// </summary>
		/// <param name="libver">ライブラリコアのバージョン値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btGetCommLibCoreVersion")]
		private static extern int NATIVE_btGetCommLibCoreVersion(StringBuilder libver);
        //--------------------------------------
		/// <summary>
		/// 端末機のネットワークアダプタの設定情報を変更
		/// </summary>
		/// <param name="adapter">指定アダプタの設定対象を指定</param>
		/// <param name="kind">アダプタの設定種別を指定</param>
		/// <param name="value">指定kindに依存する設定情報で、BT_LIB_ADAPTER_STRUCT構造体を参照、設定する詳細値を取得可能</param>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btSetNetworkAdapter")]
		private static extern int NATIVE_btSetNetworkAdapter(UInt32 adapter, UInt32 kind, IntPtr value);
		//-------------------------
		/// <summary>
		/// 端末機のネットワークアダプタの設定情報を取得
		/// </summary>
		/// <param name="adapter">指定アダプタの取得対象を指定</param>
		/// <param name="kind">アダプタの取得種別を指定</param>
		/// <param name="value">指定kindに依存する設定情報で、BT_LIB_ADAPTER_STRUCT構造体を参照（取得状態番号取得BT_LIB_ADAPTER_STATE）</param>
		[DllImport("btCommLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btGetNetworkAdapter")]
		private static extern int NATIVE_btGetNetworkAdapter(UInt32 adapter, UInt32 kind, IntPtr value);
		
		//-------------------------
		// 関数定義(エクスポート)
		//-------------------------
		/// <summary>
		/// 端末機のライブラリコアのバージョンを取得
		/// </summary>
		/// <param name="libver">ライブラリコアのバージョン値</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btGetCommLibCoreVersion(StringBuilder libver)
		{
			int ret = 0;

			// A null libver is passed through as a null pointer and no copy-back follows.
			if (libver == null)
			{
				ret = NATIVE_btGetCommLibCoreVersion(libver);
			}
			else
			{
				// 文字列結合
				StringBuilder libver_int = new StringBuilder("", libver.Capacity + 1);

				// The temporary is one character larger than libver's capacity, and libver is
				// refilled with its text whatever ret is.
				ret = NATIVE_btGetCommLibCoreVersion(libver_int);

				// 文字列クリア後、文字列を設定
				libver.Length = 0;
				libver.Insert(0, libver_int.ToString());

			}

			return ret;
		}
		//-----------------------
		/// <summary>
		/// 端末機のLIBRARYのバージョン
		/// </summary>
		/// <param name="libver">ライブラリバージョン</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btGetCommLibWrapVersion(ref StringBuilder libver)
		{
			int ret = 0;

			try
			{
				// GetExecutingAssembly returns the assembly holding this Utility class, so the
				// version reported is the wrapper's, not the calling application's or the native
				// core's.
				System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
				Version ver = asm.GetName().Version;
				libver.Remove(0, libver.Length);
				libver.Insert(0, ver.ToString());

				return ret;
			}
			catch
			{
				// Any exception, including the NullReferenceException from a null libver, is
				// turned into -1 instead of propagating.
				return -1;
			}
		}
		//-------------------------
		/// <summary>
		/// 端末機のネットワークアダプタの設定情報を変更
		/// </summary>
		/// <param name="adapter">指定アダプタの設定対象を指定</param>
		/// <param name="kind">アダプタの設定種別を指定</param>
		/// <param name="value">指定kindに依存する設定情報で、BT_LIB_ADAPTER_STRUCT構造体を参照、設定する詳細値を取得可能</param>
		public static int btSetNetworkAdapter(UInt32 adapter, UInt32 kind, IntPtr value)
		{
			int ret = 0;

			// value must point to memory laid out as the native side expects for kind; this
			// wrapper neither allocates, reads nor frees it.
			ret = NATIVE_btSetNetworkAdapter(adapter, kind, value);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// 端末機のネットワークアダプタの設定情報を取得
		/// </summary>
		/// <param name="adapter">指定アダプタの取得対象を指定</param>
		/// <param name="kind">アダプタの取得種別を指定</param>
		/// <param name="value">指定kindに依存する設定情報で、BT_LIB_ADAPTER_STRUCT構造体を参照（取得状態番号取得BT_LIB_ADAPTER_STATE）</param>
		public static int btGetNetworkAdapter(UInt32 adapter, UInt32 kind, IntPtr value)
		{
			int ret = 0;

			// The native side writes through value, so the caller's block must be large enough for
			// whatever structure kind selects.
			ret = NATIVE_btGetNetworkAdapter(adapter, kind, value);

			return ret;
		}
	}
}
