/*
 * Exposes the request-manager functions of btUnifyLib.dll to managed code: each public static
 * method forwards to a private DllImport declaration that uses the Winapi calling convention with
 * Unicode strings, and returns the native result code unchanged, 0 meaning success. Scalar and ref
 * arguments pass straight through. Structure arguments are copied into a CoTaskMem block that
 * lives only for the native call, and the structure getters copy that block back only when the
 * call returns 0. The string getters let the native side fill a fresh StringBuilder one character
 * larger than the caller's, then replace the caller's text with it.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
//---------------------------------------
using Syrivo.LibDef;
//---------------------------------------
namespace Syrivo.CommLib
{
	/// <summary>
	/// Holds only static members and no fields, so nothing is kept between calls and no instance is
	/// ever needed.
	/// </summary>
	public class RQMgr
	{
		//-------------------------
		// 関数定義
		//-------------------------
		/// <summary>
		/// データベースアクセス機能の有効／無効を設定
		/// </summary>
		/// <param name="enable">データベースアクセス機能の有効／無効</param>
		/// <param name="synctime">データベースの通信間隔[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQSetEnable")]
		private extern static int NATIVE_btRQSetEnable(Int32 enable, Int32 synctime);
		//-------------------------
		/// <summary>
		/// データベースアクセス機能の有効／無効を取得
		/// </summary>
		/// <param name="enable">データベースアクセス機能の有効／無効</param>
		/// <param name="synctime">データベースの通信間隔[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQGetEnable")]
		private extern static int NATIVE_btRQGetEnable(ref Int32 enable, ref Int32 synctime);
		//-------------------------
		/// <summary>
		/// リクエストのタイムアウト時間を設定
		/// </summary>
		/// <param name="timeout">リクエストのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQSetTimeout")]
		private extern static int NATIVE_btRQSetTimeout(UInt32 timeout);
		//-------------------------
		/// <summary>
		/// リクエストのタイムアウト時間を取得
		/// </summary>
		/// <param name="timeout">リクエストのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQGetTimeout")]
		private extern static int NATIVE_btRQGetTimeout(ref UInt32 timeout);
		//-------------------------
		/// <summary>
		/// ファイルのタイムアウト時間を設定
		/// </summary>
		/// <param name="timeout">ファイルのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQSetFileTimeout")]
		private extern static int NATIVE_btRQSetFileTimeout(UInt32 timeout);
		//-------------------------
		/// <summary>
		/// ファイルのタイムアウト時間を取得
		/// </summary>
		/// <param name="timeout">ファイルのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQGetFileTimeout")]
		private extern static int NATIVE_btRQGetFileTimeout(ref UInt32 timeout);
		//-------------------------
		/// <summary>
		/// データベースアクセス情報を設定
		/// </summary>
		/// <param name="info">データベースアクセス情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBSetInfo")]
		private extern static int NATIVE_btRQDBSetInfo(IntPtr info);
		//-------------------------
		/// <summary>
		/// データベースアクセス情報を取得
		/// </summary>
		/// <param name="info">データベースアクセス情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBGetInfo")]
		private extern static int NATIVE_btRQDBGetInfo(IntPtr info);
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエスト結果のフィールド数を取得
		/// </summary>
		/// <param name="num">フィールド数</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBGetResultFieldNum")]
		private extern static int NATIVE_btRQDBGetResultFieldNum(ref UInt32 num);
		//-------------------------
		/// <summary>
		/// データベースアクセステーブルのデータプロパティ情報を設定
		/// </summary>
		/// <param name="meminfo">レジストラ,メモリ種別</param>
		/// <param name="dataindex">データ番号</param>
		/// <param name="prop">データプロパティ情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBSetPropData")]
		private extern static int NATIVE_btRQDBSetPropData(UInt32 meminfo, UInt32 dataindex, IntPtr prop);
		//-------------------------
		/// <summary>
		/// データベースアクセステーブルのデータプロパティ情報を取得
		/// </summary>
		/// <param name="meminfo">レジストラ,メモリ種別</param>
		/// <param name="dataindex">データ番号</param>
		/// <param name="prop">データプロパティ情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBGetPropData")]
		private extern static int NATIVE_btRQDBGetPropData(UInt32 meminfo, UInt32 dataindex, IntPtr prop);
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエストの結果を取得
		/// </summary>
		/// <param name="result">リクエストの結果</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBGetResult")]
		private extern static int NATIVE_btRQDBGetResult(ref Int32 result);
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエストの実行
		/// </summary>
		/// <param name="request">データベースアクセスリクエスト</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBExec")]
		private extern static int NATIVE_btRQDBExec(UInt32 request);
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエストの実行
		/// </summary>
		/// <param name="sql">SQL文</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQDBExecSQL")]
		private extern static int NATIVE_btRQDBExecSQL(StringBuilder sql);
		//-------------------------
		/// <summary>
		/// ファイルアクセスのパス名およびファイル名を設定
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileSetPath")]
		private extern static int NATIVE_btRQFileSetPath(StringBuilder path, StringBuilder name);
		//-------------------------
		/// <summary>
		/// ファイルアクセスのパス名およびファイル名を取得
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileGetPath")]
		private extern static int NATIVE_btRQFileGetPath(StringBuilder path, StringBuilder name);
		//-------------------------
		/// <summary>
		/// ファイルアクセスの現在位置を設定
		/// </summary>
		/// <param name="pos">読み出し位置</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileSetCurPos")]
		private extern static int NATIVE_btRQFileSetCurPos(UInt32 pos);
		//-------------------------
		/// <summary>
		/// ファイルアクセスの現在位置を取得
		/// </summary>
		/// <param name="pos">読み出し位置</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileGetCurPos")]
		private extern static int NATIVE_btRQFileGetCurPos(ref UInt32 pos);
		//-------------------------
		/// <summary>
		/// ファイルアクセスの結果を取得
		/// </summary>
		/// <param name="result">リクエストの結果</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileGetResult")]
		private extern static int NATIVE_btRQFileGetResult(ref Int32 result);
		//-------------------------
		/// <summary>
		/// ファイルアクセスの文字列入力
		/// </summary>
		/// <param name="len">文字数</param>
		/// <param name="str">読み込み文字列</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileGets")]
		private extern static int NATIVE_btRQFileGets(UInt32 len, StringBuilder str);
		//-------------------------
		/// <summary>
		/// ファイルアクセスの文字列出力
		/// </summary>
		/// <param name="str">書き込み文字列</param>
		/// <param name="mode">改行モード true:改行あり false:改行なし</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFilePuts")]
		private extern static int NATIVE_btRQFilePuts(StringBuilder str, UInt32 mode);
		//-------------------------
		/// <summary>
		/// ファイルアクセスのブロック入力
		/// </summary>
		/// <param name="len">文字数</param>
		/// <param name="str">読み込み文字列</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileRead")]
		private extern static int NATIVE_btRQFileRead(UInt32 len, StringBuilder str);
		//-------------------------
		/// <summary>
		/// ファイルアクセスのブロック出力
		/// </summary>
		/// <param name="str">書き込み文字列</param>
		/// <param name="mode">書き込みモード</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileWrite")]
		private extern static int NATIVE_btRQFileWrite(StringBuilder str, UInt32 mode);
		//-------------------------
		/// <summary>
		/// ファイルアクセスのファイル単位入力
		/// </summary>
		/// <param name="remoteFile">(入力)リクエストドライバのファイル名称</param>
		/// <param name="localFile">(出力)端末機のファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFileGetFile")]
		private extern static int NATIVE_btRQFileGetFile(StringBuilder remoteFile, StringBuilder localFile);
		//-------------------------
		/// <summary>
		/// ファイルアクセスのファイル単位出力
		/// </summary>
		/// <param name="localFile">(入力)端末機のファイル名称</param>
		/// <param name="remoteFile">(出力)リクエストドライバのファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQFilePutFile")]
		private extern static int NATIVE_btRQFilePutFile(StringBuilder localFile, StringBuilder remoteFile);
		//-------------------------
		/// <summary>
		/// ユーザリクエストのリクエストコードを設定
		/// </summary>
		/// <param name="id">リクエストコード</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDSetID")]
		private extern static int NATIVE_btRQUDSetID(UInt32 id);
		//-------------------------
		/// <summary>
		/// ユーザリクエストのリクエストコードを取得
		/// </summary>
		/// <param name="id">リクエストコード</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDGetID")]
		private extern static int NATIVE_btRQUDGetID(ref UInt32 id);
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いるパス名およびファイル名を設定
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDSetPath")]
		private extern static int NATIVE_btRQUDSetPath(StringBuilder path, StringBuilder name);
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いるパス名およびファイル名を取得
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDGetPath")]
		private extern static int NATIVE_btRQUDGetPath(StringBuilder path, StringBuilder name);
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いる端末機のファイル名を設定
		/// </summary>
		/// <param name="localFile">端末機のファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDSetFileInfo")]
		private extern static int NATIVE_btRQUDSetFileInfo(StringBuilder localFile);
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いる端末機のファイル名を取得
		/// </summary>
		/// <param name="localFile">端末機のファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDGetFileInfo")]
		private extern static int NATIVE_btRQUDGetFileInfo(StringBuilder localFile);
		//-------------------------
		/// <summary>
		/// ユーザリクエストの実行結果を取得
		/// </summary>
		/// <param name="result">リクエストの結果</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDGetResult")]
		private extern static int NATIVE_btRQUDGetResult(ref Int32 result);
		//-------------------------
		/// <summary>
		/// ユーザリクエストの実行
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQUDExec")]
		private extern static int NATIVE_btRQUDExec();
		//-------------------------
		/// <summary>
		/// リクエスト再送信
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQRetry")]
		private extern static int NATIVE_btRQRetry();
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエスト処理結果データ取得
		/// </summary>
		/// <param name="data">戻り文字列押し出し変数</param>
		/// <returns>0ー成功、0以外＝失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQGetLastData")]
		private extern static int NATIVE_btRQGetLastData(StringBuilder data);
		//-------------------------
		/// <summary>
		/// リクエストドライバに対してのオプション設定 
		/// </summary>
		/// <param name="type">オプション種別</param>
		/// <param name="index">オプション番号</param>
		/// <param name="data">オプションデータ</param>
		/// <returns>0ー成功、0以外＝失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQSetOption")]
		private extern static int NATIVE_btRQSetOption(UInt32 type, UInt32 index, StringBuilder data);
		//-------------------------
		/// <summary>
		/// リクエストドライバに対してのオプション取得
		/// </summary>
		/// <param name="type">オプション種別</param>
		/// <param name="memkind">メモリ種別</param>
		/// <param name="index">オプション番号</param>
		/// <param name="data">オプションデータ</param>
		/// <returns>0ー成功、0以外＝失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQGetOption")]
		private extern static int NATIVE_btRQGetOption(UInt32 type, UInt32 memkind, UInt32 index, StringBuilder data);
		//-------------------------
		/// <summary>
		/// リクエストサーバのポート番号を設定
		/// </summary>
		/// <param name="portNo">ポート番号</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQSetPort")]
		private extern static int NATIVE_btRQSetPort(UInt32 portNo);
		//-------------------------
		/// <summary>
		/// リクエストサーバのポート番号を取得
		/// </summary>
		/// <param name="portNo">ポート番号</param>
		/// <returns>0=成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btRQGetPort")]
		private extern static int NATIVE_btRQGetPort(ref UInt32 portNo);
		//-------------------------
		/// <summary>
		/// リクエストサーバのIPアドレスを設定
		/// </summary>
		/// <param name="ipAddr">リクエストサーバのIPアドレス文字列</param>
		/// <returns>0ー成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btSetHostIPaddr")]
		private extern static int NATIVE_btSetHostIPaddr(StringBuilder ipAddr);
		//-------------------------
		/// <summary>
		/// リクエストサーバのIPアドレスを取得
		/// </summary>
		/// <param name="ipAddr">リクエストサーバのIPアドレス文字列</param>
		/// <returns>0ー成功、0以外=失敗</returns>
		[DllImport("btUnifyLib.dll", CallingConvention = CallingConvention.Winapi, CharSet = CharSet.Unicode, EntryPoint = "btGetHostIPaddr")]
		private extern static int NATIVE_btGetHostIPaddr(StringBuilder ipAddr);
		//-------------------------
		// 関数定義(エクスポート)
		//-------------------------
		/// <summary>
		/// データベースアクセス機能の有効／無効を設定
		/// </summary>
		/// <param name="enable">データベースアクセス機能の有効／無効</param>
		/// <param name="synctime">データベースの通信間隔[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQSetEnable(Int32 enable, Int32 synctime)
		{
			// ret starts at 0 but the native result always overwrites it, so this initial 0 never
			// reaches the caller; the same holds in every forwarding method below.
			int ret = 0;

			// enable and synctime go to the native side by value, with no range check in this
			// wrapper, so an unsuitable value can only show up as a nonzero return.
			ret = NATIVE_btRQSetEnable(enable, synctime);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセス機能の有効／無効を取得
		/// </summary>
		/// <param name="enable">データベースアクセス機能の有効／無効</param>
		/// <param name="synctime">データベースの通信間隔[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQGetEnable(ref Int32 enable, ref Int32 synctime)
		{
			int ret = 0;

			// Each ref Int32 is passed as a pointer to the caller's own variable, so the native
			// side writes straight into it; ret is not checked here, so both values are whatever
			// the native call left in them.
			ret = NATIVE_btRQGetEnable(ref enable, ref synctime);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストのタイムアウト時間を設定
		/// </summary>
		/// <param name="timeout">リクエストのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQSetTimeout(UInt32 timeout)
		{
			int ret = 0;

			// timeout is unsigned, so a negative count of seconds cannot be passed at all; 0 and
			// very large values go through unchecked.
			ret = NATIVE_btRQSetTimeout(timeout);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストのタイムアウト時間を取得
		/// </summary>
		/// <param name="timeout">リクエストのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQGetTimeout(ref UInt32 timeout)
		{
			int ret = 0;

			// timeout is written through the ref by the native side; as with the other getters,
			// the wrapper returns ret without looking at it.
			ret = NATIVE_btRQGetTimeout(ref timeout);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルのタイムアウト時間を設定
		/// </summary>
		/// <param name="timeout">ファイルのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQSetFileTimeout(UInt32 timeout)
		{
			int ret = 0;

			// Same pass-through as btRQSetTimeout, but to a separate native entry point, so the
			// file timeout and the request timeout are set independently.
			ret = NATIVE_btRQSetFileTimeout(timeout);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルのタイムアウト時間を取得
		/// </summary>
		/// <param name="timeout">ファイルのタイムアウト時間[単位：秒]</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQGetFileTimeout(ref UInt32 timeout)
		{
			int ret = 0;

			// The file timeout is written into the caller's variable through the ref; ret is
			// returned as is.
			ret = NATIVE_btRQGetFileTimeout(ref timeout);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセス情報を設定
		/// </summary>
		/// <param name="info">データベースアクセス情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBSetInfo(BT_RQ_DBINFO info)
		{
			int ret = 0;
			// This instance exists only so Marshal.SizeOf can measure the marshaled layout; its
			// contents are replaced by info before use.
			BT_RQ_DBINFO info_out_buff = new BT_RQ_DBINFO();
			
			// Allocates an unmanaged block the size of the marshaled BT_RQ_DBINFO; the native
			// function receives a pointer to this copy, never to the caller's struct.
			IntPtr info_out = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_out_buff));

			// Struct assignment copies all of info's fields into the local; since info arrived by
			// value, nothing done here can change the caller's struct.
			info_out_buff = info;
			// fDeleteOld is false because the block was just allocated and holds no earlier
			// structure whose fields would need releasing first.
			Marshal.StructureToPtr(info_out_buff, info_out, false);

			// The pointer is only valid for the length of this call, because the block is freed as
			// soon as it returns.
			ret = NATIVE_btRQDBSetInfo(info_out);
			
			// Freed whatever ret is, so a failed native call does not leave the block allocated.
			Marshal.FreeCoTaskMem(info_out);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセス情報を取得
		/// </summary>
		/// <param name="info">データベースアクセス情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBGetInfo(ref BT_RQ_DBINFO info)
		{
			int ret = 0;
			// Used only to size the unmanaged block; info is not written into the block, so the
			// native side starts from memory this wrapper never filled.
			BT_RQ_DBINFO info_int_buff = new BT_RQ_DBINFO();

			IntPtr info_int = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_int_buff));

			// The native function fills the block at info_int; the caller's info is untouched
			// until the check below.
			ret = NATIVE_btRQDBGetInfo(info_int);

			// Only a 0 result copies the block back, so after a failure info keeps exactly the
			// value the caller passed in instead of picking up bytes the native side may not have
			// written.
			if (ret == 0)
			{
				// PtrToStructure builds a new managed BT_RQ_DBINFO from the block's bytes, and the
				// assignment replaces the caller's whole struct through the ref.
				info_int_buff = (BT_RQ_DBINFO)Marshal.PtrToStructure(info_int, typeof(BT_RQ_DBINFO));
				info = info_int_buff;
			}

			// Freed on both the success and failure paths; on success it happens after
			// PtrToStructure has already made its managed copy.
			Marshal.FreeCoTaskMem(info_int);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエスト結果のフィールド数を取得
		/// </summary>
		/// <param name="num">フィールド数</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBGetResultFieldNum(ref UInt32 num)
		{
			int ret = 0;

			// num is passed as a pointer to the caller's variable and filled by the native side;
			// ret is not checked before returning.
			ret = NATIVE_btRQDBGetResultFieldNum(ref num);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセステーブルのデータプロパティ情報を設定
		/// </summary>
		/// <param name="meminfo">レジストラ,メモリ種別</param>
		/// <param name="dataindex">データ番号</param>
		/// <param name="prop">データプロパティ情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBSetPropData(UInt32 meminfo, UInt32 dataindex, BT_RQ_DBPROP prop)
		{
			int ret = 0;
			// Only used for Marshal.SizeOf; it is overwritten with prop before being marshaled.
			BT_RQ_DBPROP prop_out_buff = new BT_RQ_DBPROP();

			// Same temporary-block scheme as btRQDBSetInfo: the struct is copied into unmanaged
			// memory that lives only for the native call.
			IntPtr prop_out = Marshal.AllocCoTaskMem(Marshal.SizeOf(prop_out_buff));

			prop_out_buff = prop;
			// fDeleteOld is false since the block is fresh and holds no earlier structure.
			Marshal.StructureToPtr(prop_out_buff, prop_out, false);

			// meminfo and dataindex pass through unchanged and, together with the copied prop,
			// tell the native side which table entry to set.
			ret = NATIVE_btRQDBSetPropData(meminfo, dataindex, prop_out);

			// Freed regardless of ret, right after the native call returns.
			Marshal.FreeCoTaskMem(prop_out);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセステーブルのデータプロパティ情報を取得
		/// </summary>
		/// <param name="meminfo">レジストラ,メモリ種別</param>
		/// <param name="dataindex">データ番号</param>
		/// <param name="prop">データプロパティ情報</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBGetPropData(UInt32 meminfo, UInt32 dataindex, ref BT_RQ_DBPROP prop)
		{
			int ret = 0;
			BT_RQ_DBPROP prop_int_buff = new BT_RQ_DBPROP();

			// The block is not filled from prop beforehand; the native side is expected to write
			// the whole structure.
			IntPtr prop_int = Marshal.AllocCoTaskMem(Marshal.SizeOf(prop_int_buff));

			ret = NATIVE_btRQDBGetPropData(meminfo, dataindex, prop_int);

			// prop is replaced only on a 0 result; on failure the caller's struct stays as it was
			// passed.
			if (ret == 0)
			{
				prop_int_buff = (BT_RQ_DBPROP)Marshal.PtrToStructure(prop_int, typeof(BT_RQ_DBPROP));
				prop = prop_int_buff;
			}

			// Freed after any copy-back, on both paths.
			Marshal.FreeCoTaskMem(prop_int);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエストの結果を取得
		/// </summary>
		/// <param name="result">リクエストの結果</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBGetResult(ref Int32 result)
		{
			int ret = 0;

			// Two separate outcomes come back: the return value says whether the native call
			// worked, while result, written through the ref, carries the outcome of the database
			// request itself.
			ret = NATIVE_btRQDBGetResult(ref result);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエストの実行
		/// </summary>
		/// <param name="request">データベースアクセスリクエスト</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBExec(UInt32 request)
		{
			int ret = 0;

			// request is an unsigned code passed unchanged; the wrapper does not compare it with
			// any known set of requests.
			ret = NATIVE_btRQDBExec(request);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエストの実行
		/// </summary>
		/// <param name="sql">SQL文</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQDBExecSQL(StringBuilder sql)
		{
			int ret = 0;

			// The SQL text is taken from the StringBuilder and handed to the native side as a
			// Unicode buffer, with no copy or check in this wrapper.
			ret = NATIVE_btRQDBExecSQL(sql);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスのパス名およびファイル名を設定
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileSetPath(StringBuilder path, StringBuilder name)
		{
			int ret = 0;

			// Both builders go straight to the native call, so their current text is exactly what
			// the native side receives.
			ret = NATIVE_btRQFileSetPath(path, name);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスのパス名およびファイル名を取得
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileGetPath(StringBuilder path, StringBuilder name)
		{
			int ret = 0;

			// 入力チェック
			if(path==null || name==null)
			{
				// If either builder is null, both are passed as they are: a null one becomes a
				// null pointer and a non-null one is written by the native side directly, without
				// the temporary copy used below.
				ret = NATIVE_btRQFileGetPath(path, name);
			}
			else
			{
				// 文字列結合
				StringBuilder path_int = new StringBuilder("",path.Capacity +1);
				// Each temporary gets one more character of capacity than the caller's builder, so
				// a path builder of capacity 260 gives the native side a buffer of 261.
				StringBuilder name_int = new StringBuilder("",name.Capacity +1);

				// The native side writes into the temporaries, not into path and name.
				ret = NATIVE_btRQFileGetPath(path_int, name_int);

				// 文字列クリア後、文字列を設定
				path.Length = 0;
				// Clearing and refilling happen whatever ret is, so after a failed call path and
				// name hold whatever the temporaries contain, which is the empty text they were
				// created with unless the native side wrote to them.
				name.Length = 0;
				// Inserting at 0 into an emptied builder replaces its text while keeping the same
				// StringBuilder instance, which is how the result reaches the caller without ref
				// parameters.
				path.Insert(0, path_int.ToString());
				name.Insert(0, name_int.ToString());

			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスの現在位置を設定
		/// </summary>
		/// <param name="pos">読み出し位置</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileSetCurPos(UInt32 pos)
		{
			int ret = 0;

			// pos is unsigned and passed unchanged; the wrapper does not compare it with the size
			// of any file.
			ret = NATIVE_btRQFileSetCurPos(pos);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスの現在位置を取得
		/// </summary>
		/// <param name="pos">読み出し位置</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileGetCurPos(ref UInt32 pos)
		{
			int ret = 0;

			// pos is filled through the ref by the native side and returned without a check of
			// ret.
			ret = NATIVE_btRQFileGetCurPos(ref pos);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスの結果を取得
		/// </summary>
		/// <param name="result">リクエストの結果</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileGetResult(ref Int32 result)
		{
			int ret = 0;

			// As with btRQDBGetResult, ret reports whether the call worked and result, written
			// through the ref, reports the outcome of the file request.
			ret = NATIVE_btRQFileGetResult(ref result);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスの文字列入力
		/// </summary>
		/// <param name="len">文字数</param>
		/// <param name="str">読み込み文字列</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileGets(UInt32 len, StringBuilder str)
		{
			int ret = 0;

			// 入力チェック
			if(str==null)
			{
				// A null str reaches the native side as a null pointer, with len unchanged, and
				// nothing is copied afterwards.
				ret = NATIVE_btRQFileGets(len, str);
			}
			else
			{
				// 文字列結合
				StringBuilder str_int = new StringBuilder("",str.Capacity +1);

				// len is passed exactly as given and is not compared with the buffer; the
				// temporary's size comes from str.Capacity + 1, so a capacity of 100 gives a
				// 101-character buffer whatever len says.
				ret = NATIVE_btRQFileGets(len, str_int);

				// 文字列クリア後、文字列を設定
				str.Length = 0;
				// str is refilled whatever ret is, so after a failure it ends up empty unless the
				// native side wrote into the temporary.
				str.Insert(0, str_int.ToString());

			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスの文字列出力
		/// </summary>
		/// <param name="str">書き込み文字列</param>
		/// <param name="mode">改行モード true:改行あり false:改行なし</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFilePuts(StringBuilder str, UInt32 mode)
		{
			int ret = 0;

			// mode is passed as the number the caller supplies; nothing here converts a bool into
			// it or checks its value.
			ret = NATIVE_btRQFilePuts(str, mode);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスのブロック入力
		/// </summary>
		/// <param name="len">文字数</param>
		/// <param name="str">読み込み文字列</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileRead(UInt32 len, StringBuilder str)
		{
			int ret = 0;

			// 入力チェック
			if(str==null)
			{
				// Null str goes through as a null pointer with no copy-back, as in btRQFileGets.
				ret = NATIVE_btRQFileRead(len, str);
			}
			else
			{
				// 文字列結合
				StringBuilder str_int = new StringBuilder("",str.Capacity +1);

				// Same sizing as btRQFileGets: the temporary holds str.Capacity + 1 characters,
				// independent of the len passed alongside it.
				ret = NATIVE_btRQFileRead(len, str_int);

				// 文字列クリア後、文字列を設定
				str.Length = 0;
				// The caller's builder is replaced with the temporary's text regardless of ret.
				str.Insert(0, str_int.ToString());

			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスのブロック出力
		/// </summary>
		/// <param name="str">書き込み文字列</param>
		/// <param name="mode">書き込みモード</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileWrite(StringBuilder str, UInt32 mode)
		{
			int ret = 0;

			// str is passed in place without a temporary, and mode goes through unchanged.
			ret = NATIVE_btRQFileWrite(str, mode);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスのファイル単位入力
		/// </summary>
		/// <param name="remoteFile">(入力)リクエストドライバのファイル名称</param>
		/// <param name="localFile">(出力)端末機のファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFileGetFile(StringBuilder remoteFile, StringBuilder localFile)
		{
			int ret = 0;

			// Both names are inputs here: remoteFile names the source on the request driver and
			// localFile the destination on the terminal; unlike the string getters, neither goes
			// through a temporary copy.
			ret = NATIVE_btRQFileGetFile(remoteFile, localFile);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ファイルアクセスのファイル単位出力
		/// </summary>
		/// <param name="localFile">(入力)端末機のファイル名称</param>
		/// <param name="remoteFile">(出力)リクエストドライバのファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQFilePutFile(StringBuilder localFile, StringBuilder remoteFile)
		{
			int ret = 0;

			// The opposite direction to btRQFileGetFile: localFile is the source and remoteFile
			// the destination, both passed straight through.
			ret = NATIVE_btRQFilePutFile(localFile, remoteFile);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストのリクエストコードを設定
		/// </summary>
		/// <param name="id">リクエストコード</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDSetID(UInt32 id)
		{
			int ret = 0;

			// id is passed unchanged as the request code; no range or known-value check is made
			// here.
			ret = NATIVE_btRQUDSetID(id);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストのリクエストコードを取得
		/// </summary>
		/// <param name="id">リクエストコード</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDGetID(ref UInt32 id)
		{
			int ret = 0;

			// id is written through the ref by the native side; ret is returned unchecked.
			ret = NATIVE_btRQUDGetID(ref id);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いるパス名およびファイル名を設定
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDSetPath(StringBuilder path, StringBuilder name)
		{
			int ret = 0;

			// Same pass-through as btRQFileSetPath, but to the separate user-request entry point,
			// so the two path settings are independent.
			ret = NATIVE_btRQUDSetPath(path, name);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いるパス名およびファイル名を取得
		/// </summary>
		/// <param name="path">リクエストドライバ上のパス名</param>
		/// <param name="name">リクエストドライバ上のファイル名</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDGetPath(StringBuilder path, StringBuilder name)
		{
			int ret = 0;

			// 入力チェック
			if(path==null || name==null)
			{
				// If either builder is null, both are passed directly, so a non-null one is filled
				// in place and no copy-back happens.
				ret = NATIVE_btRQUDGetPath(path, name);
			}
			else
			{
				// 文字列結合
				StringBuilder path_int = new StringBuilder("",path.Capacity +1);
				// Both temporaries are one character larger than the caller's builders, as in
				// btRQFileGetPath.
				StringBuilder name_int = new StringBuilder("",name.Capacity +1);

				// The native side fills the temporaries only.
				ret = NATIVE_btRQUDGetPath(path_int, name_int);

				// 文字列クリア後、文字列を設定
				path.Length = 0;
				// The caller's builders are emptied and refilled whatever ret is.
				name.Length = 0;
				// Insert at 0 into the emptied builders replaces their text in the instances the
				// caller holds.
				path.Insert(0, path_int.ToString());
				name.Insert(0, name_int.ToString());

			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いる端末機のファイル名を設定
		/// </summary>
		/// <param name="localFile">端末機のファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDSetFileInfo(StringBuilder localFile)
		{
			int ret = 0;

			// localFile is passed in place, and its current text is what the native side receives.
			ret = NATIVE_btRQUDSetFileInfo(localFile);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストのファイルアクセスに用いる端末機のファイル名を取得
		/// </summary>
		/// <param name="localFile">端末機のファイル名称</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDGetFileInfo(StringBuilder localFile)
		{
			int ret = 0;

			// 入力チェック
			if(localFile==null)
			{
				// A null localFile is passed as a null pointer and nothing is copied back.
				ret = NATIVE_btRQUDGetFileInfo(localFile);
			}
			else
			{
				// 文字列結合
				StringBuilder localFile_int = new StringBuilder("",localFile.Capacity +1);


				// The temporary is sized localFile.Capacity + 1 and is the only buffer the native
				// side writes.
				ret = NATIVE_btRQUDGetFileInfo(localFile_int);

				// 文字列クリア後、文字列を設定
				localFile.Length = 0;
				// localFile is emptied and given the temporary's text regardless of ret.
				localFile.Insert(0, localFile_int.ToString());
			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストの実行結果を取得
		/// </summary>
		/// <param name="result">リクエストの結果</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDGetResult(ref Int32 result)
		{
			int ret = 0;

			// ret reports the call itself, while result, written through the ref, holds the
			// outcome of the user request.
			ret = NATIVE_btRQUDGetResult(ref result);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// ユーザリクエストの実行
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQUDExec()
		{
			int ret = 0;

			// No arguments cross here; the only output is the native result code, and the
			// request's own outcome is read separately with btRQUDGetResult.
			ret = NATIVE_btRQUDExec();

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエスト再送信
		/// </summary>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQRetry()
		{
			int ret = 0;

			// No arguments are passed and the class keeps no record of earlier requests, so what
			// gets resent is decided entirely on the native side.
			ret = NATIVE_btRQRetry();

			return ret;
		}
		//-------------------------
		/// <summary>
		/// データベースアクセスリクエスト処理結果データ取得
		/// </summary>
		/// <param name="data">戻り文字列押し出し変数</param>
		/// <returns>0ー成功、0以外＝失敗</returns>
		public static int btRQGetLastData(StringBuilder data)
		{
			int ret = 0;

			// 入力チェック
			if(data == null)
			{
				// A null data is passed through as a null pointer, with no copy-back.
				ret = NATIVE_btRQGetLastData(data);
			}
			else
			{
				// 文字列結合
				StringBuilder data_int = new StringBuilder("",data.Capacity + 1);

				// The temporary has data.Capacity + 1 characters, so a capacity of 1024 gives the
				// native side a 1025-character buffer.
				ret = NATIVE_btRQGetLastData(data_int);

				// 文字列クリア後、文字列を設定
				data.Length = 0;
				// data is cleared and refilled whatever ret is, so after a failure it holds only
				// what the temporary received.
				data.Insert(0, data_int.ToString());

			}
			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストドライバに対してのオプション設定 
		/// </summary>
		/// <param name="type">オプション種別</param>
		/// <param name="index">オプション番号</param>
		/// <param name="data">オプションデータ</param>
		/// <returns>0ー成功、0以外＝失敗</returns>
		public static int btRQSetOption(UInt32 type, UInt32 index, StringBuilder data)
		{
			int ret = 0;

			// Unlike btRQGetOption there is no memkind argument; type, index and data are passed
			// unchanged, data in place.
			ret = NATIVE_btRQSetOption(type,index,data);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストドライバに対してのオプション取得
		/// </summary>
		/// <param name="type">オプション種別</param>
		/// <param name="memkind">メモリ種別</param>
        /// <param name="index">オプション番号</param>
		/// <param name="data">オプションデータ</param>
		/// <returns>0ー成功、0以外＝失敗</returns>
		public static int btRQGetOption(UInt32 type, UInt32 memkind, UInt32 index, StringBuilder data)
		{
			int ret = 0;

			// 入力チェック
			if( data == null)
			{
				// A null data goes through as a null pointer alongside the unchanged type, memkind
				// and index.
				ret = NATIVE_btRQGetOption(type, memkind, index, data);
			}
			else
			{
				// 文字列結合
				StringBuilder data_int = new StringBuilder("",data.Capacity + 1);

				// type, memkind and index pass through unchanged; only the output text goes via
				// the temporary of data.Capacity + 1 characters.
				ret = NATIVE_btRQGetOption(type,memkind,index, data_int);

				// 文字列クリア後、文字列を設定
				data.Length = 0;
				// data is emptied and refilled with the temporary's text regardless of ret.
				data.Insert(0, data_int.ToString());
			}

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストサーバのポート番号を設定
		/// </summary>
		/// <param name="portNo">ポート番号</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQSetPort(UInt32 portNo)
		{
			int ret = 0;

			// portNo is a UInt32, so values above the 16-bit port range are not rejected by this
			// wrapper.
			ret = NATIVE_btRQSetPort(portNo);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストサーバのポート番号を取得
		/// </summary>
		/// <param name="portNo">ポート番号</param>
		/// <returns>0=成功、0以外=失敗</returns>
		public static int btRQGetPort(ref UInt32 portNo)
		{
			int ret = 0;

			// portNo is written through the ref by the native side; ret is returned unchecked.
			ret = NATIVE_btRQGetPort(ref portNo);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストサーバのIPアドレスを設定
		/// </summary>
		/// <param name="ipAddr">リクエストサーバのIPアドレス文字列</param>
		/// <returns>0ー成功、0以外=失敗</returns>
		public static int btSetHostIPaddr(StringBuilder ipAddr)
		{
			int ret = 0;

			// The address text is passed in place; the wrapper does not parse or check its format.
			ret = NATIVE_btSetHostIPaddr(ipAddr);

			return ret;
		}
		//-------------------------
		/// <summary>
		/// リクエストサーバのIPアドレスを取得
		/// </summary>
		/// <param name="ipAddr">リクエストサーバのIPアドレス文字列</param>
		/// <returns>0ー成功、0以外=失敗</returns>
		public static int btGetHostIPaddr(StringBuilder ipAddr)
		{
			int ret = 0;

			// 入力チェック
			if(ipAddr==null)
			{
				// A null ipAddr becomes a null pointer and nothing is copied back.
				ret = NATIVE_btGetHostIPaddr(ipAddr);
			}
			else
			{
				// 文字列結合
				StringBuilder ipAddr_int = new StringBuilder("",ipAddr.Capacity +1);

				// The native side writes the address into a temporary one character larger than
				// ipAddr's capacity.
				ret = NATIVE_btGetHostIPaddr(ipAddr_int);

				// 文字列クリア後、文字列を設定
				ipAddr.Length = 0;
				// ipAddr is cleared and refilled whatever ret is, so a failed call leaves it with
				// only what the temporary received.
				ipAddr.Insert(0, ipAddr_int.ToString());

			}

			return ret;
		}
	}
}
