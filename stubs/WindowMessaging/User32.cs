// Stand-in for the Windows messaging calls of user32 and kernel32 (SendMessage(Timeout),
// PostMessage, RegisterWindowMessage, SetForegroundWindow, LoadLibraryEx) that a program's
// processes use to talk to each other's windows. A message reaches the window's WndProc on the
// window's UI thread: in this process directly, in another process through a loopback TCP
// connection to that process. Each process that calls in listens on 127.0.0.1 (a free port) and
// writes its port to a file named after its id in a folder per X display under the temp folder;
// a message for a window not of this process is offered to each of those processes in turn.
// WM_COPYDATA's data are copied across; other messages carry wParam and lParam as numbers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace WindowMessaging
{
	public static class User32
	{
		public const int WM_COPYDATA = 0x4A;
		private static readonly object s_oLock = new object();
		private static readonly Dictionary<string, int> s_oRegistered = new Dictionary<string, int>();
		private static readonly MethodInfo s_oWndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
		private static TcpListener s_oListener;
		private static volatile bool s_bEnded;

		private static string Folder
		{
			get
			{
				string strDisplay = (Environment.GetEnvironmentVariable("DISPLAY") ?? "none").Replace(':', '_').Replace('/', '_');
				return Path.Combine(Path.Combine(Path.GetTempPath(), "galtarix-windows"), strDisplay);
			}
		}

		/// <summary>The same number for the same name on this machine, in the range Windows uses (0xC000-0xFFFF).</summary>
		public static int RegisterWindowMessage(string strMessage)
		{
			Listen();
			int nHash = 0;
			foreach (char c in strMessage)
			{
				nHash = unchecked(nHash * 31 + c);
			}
			return 0xC000 + (nHash & 0x3FFF);
		}

		public static IntPtr SendMessage(IntPtr hWnd, int nMsg, IntPtr wParam, IntPtr lParam)
		{
			UIntPtr nResult = UIntPtr.Zero;
			SendMessageTimeout(hWnd, nMsg, wParam, lParam, 0, 0, ref nResult);
			return new IntPtr((long)nResult.ToUInt64());
		}

		/// <summary>Nonzero when the window took the message; its answer in lpdwResult.</summary>
		public static IntPtr SendMessageTimeout(IntPtr hWnd, int nMsg, IntPtr wParam, IntPtr lParam, uint fuFlags, uint uTimeout, ref UIntPtr lpdwResult)
		{
			long nResult;
			if (!Deliver(hWnd, nMsg, wParam, lParam, false, uTimeout == 0 ? 30000 : (int)uTimeout, out nResult))
			{
				return IntPtr.Zero;
			}
			lpdwResult = new UIntPtr(unchecked((ulong)nResult));
			return new IntPtr(1);
		}

		/// <summary>Queues the message for the window; nonzero when the window exists.</summary>
		public static IntPtr PostMessage(IntPtr hWnd, int nMsg, IntPtr wParam, IntPtr lParam)
		{
			long nResult;
			return Deliver(hWnd, nMsg, wParam, lParam, true, 5000, out nResult) ? new IntPtr(1) : IntPtr.Zero;
		}

		public static int SetForegroundWindow(IntPtr hWnd)
		{
			Form oForm = Control.FromHandle(hWnd) as Form;
			if (oForm == null)
			{
				return 0;
			}
			oForm.Activate();
			return 1;
		}

		/// <summary>
		/// Starts this process's listener (once), so that windows of this process can be reached
		/// from the others. A program that only receives calls this first.
		/// </summary>
		public static void Listen()
		{
			lock (s_oLock)
			{
				if (s_oListener != null)
				{
					return;
				}
				s_oListener = new TcpListener(IPAddress.Loopback, 0);
				s_oListener.Start();
				Directory.CreateDirectory(Folder);
				File.WriteAllText(Path.Combine(Folder, System.Diagnostics.Process.GetCurrentProcess().Id.ToString()), ((IPEndPoint)s_oListener.LocalEndpoint).Port.ToString());
				new Thread(Serve) { IsBackground = true }.Start();
				Application.ApplicationExit += (o, e) => s_bEnded = true;
			}
		}

		private static bool Deliver(IntPtr hWnd, int nMsg, IntPtr wParam, IntPtr lParam, bool bPost, int nTimeout, out long nResult)
		{
			nResult = 0;
			Control oControl = Control.FromHandle(hWnd);
			if (oControl != null)
			{
				nResult = Dispatch(oControl, hWnd, nMsg, wParam, lParam, bPost, null);
				return true;
			}
			Listen();
			byte[] abData = null;
			long nDataKind = 0;
			if (nMsg == WM_COPYDATA && lParam != IntPtr.Zero)
			{
				IntPtr pData = Marshal.ReadIntPtr(lParam, IntPtr.Size + 4 + (IntPtr.Size - 4));
				nDataKind = Marshal.ReadIntPtr(lParam).ToInt64();
				abData = new byte[Marshal.ReadInt32(lParam, IntPtr.Size)];
				Marshal.Copy(pData, abData, 0, abData.Length);
			}
			string strOwnId = System.Diagnostics.Process.GetCurrentProcess().Id.ToString();
			foreach (string strFile in Directory.GetFiles(Folder))
			{
				if (Path.GetFileName(strFile) == strOwnId)
				{
					continue;
				}
				try
				{
					using (TcpClient oClient = new TcpClient())
					{
						oClient.Connect(IPAddress.Loopback, int.Parse(File.ReadAllText(strFile)));
						oClient.ReceiveTimeout = nTimeout;
						BinaryWriter oWriter = new BinaryWriter(oClient.GetStream());
						oWriter.Write(hWnd.ToInt64());
						oWriter.Write(nMsg);
						oWriter.Write(wParam.ToInt64());
						oWriter.Write(lParam.ToInt64());
						oWriter.Write(bPost);
						oWriter.Write(abData != null);
						if (abData != null)
						{
							oWriter.Write(nDataKind);
							oWriter.Write(abData.Length);
							oWriter.Write(abData);
						}
						oWriter.Flush();
						BinaryReader oReader = new BinaryReader(oClient.GetStream());
						if (oReader.ReadBoolean())
						{
							nResult = oReader.ReadInt64();
							return true;
						}
					}
				}
				catch (SocketException oException)
				{
					if (oException.SocketErrorCode == SocketError.ConnectionRefused)
					{
						// The process has ended: forget it.
						File.Delete(strFile);
					}
				}
				catch (IOException)
				{
					// The window's process did not answer in time.
				}
				catch (FormatException)
				{
				}
			}
			return false;
		}

		private static void Serve()
		{
			while (true)
			{
				TcpClient oClient = s_oListener.AcceptTcpClient();
				// On the thread pool: a thread started while the program ends aborts the runtime.
				ThreadPool.QueueUserWorkItem(o => Answer(oClient));
			}
		}

		private static void Answer(TcpClient oClient)
		{
			using (oClient)
			{
				try
				{
					BinaryReader oReader = new BinaryReader(oClient.GetStream());
					IntPtr hWnd = new IntPtr(oReader.ReadInt64());
					int nMsg = oReader.ReadInt32();
					IntPtr wParam = new IntPtr(oReader.ReadInt64());
					IntPtr lParam = new IntPtr(oReader.ReadInt64());
					bool bPost = oReader.ReadBoolean();
					byte[] abData = null;
					long nDataKind = 0;
					if (oReader.ReadBoolean())
					{
						nDataKind = oReader.ReadInt64();
						abData = oReader.ReadBytes(oReader.ReadInt32());
					}
					BinaryWriter oWriter = new BinaryWriter(oClient.GetStream());
					Control oControl = Control.FromHandle(hWnd);
					if (oControl == null || oControl.IsDisposed)
					{
						oWriter.Write(false);
						return;
					}
					IntPtr[] apMemory = null;
					if (abData != null)
					{
						// The COPYDATASTRUCT and its data, in this process's memory.
						apMemory = new IntPtr[] { Marshal.AllocHGlobal(Math.Max(1, abData.Length)), Marshal.AllocHGlobal(3 * IntPtr.Size) };
						Marshal.Copy(abData, 0, apMemory[0], abData.Length);
						Marshal.WriteIntPtr(apMemory[1], new IntPtr(nDataKind));
						Marshal.WriteInt32(apMemory[1], IntPtr.Size, abData.Length);
						Marshal.WriteIntPtr(apMemory[1], 2 * IntPtr.Size, apMemory[0]);
						lParam = apMemory[1];
					}
					long nResult = Dispatch(oControl, hWnd, nMsg, wParam, lParam, bPost, apMemory);
					oWriter.Write(true);
					oWriter.Write(nResult);
					oWriter.Flush();
				}
				catch (ThreadAbortException)
				{
					// The program ends.
				}
				catch (IOException)
				{
					// The sender stopped waiting (its timeout passed).
				}
				catch (Exception oException)
				{
					Console.Error.WriteLine("WindowMessaging: " + oException.Message);
				}
			}
		}

		/// <summary>Runs the window's WndProc on its thread (queued when posted); frees apMemory after.</summary>
		private static long Dispatch(Control oControl, IntPtr hWnd, int nMsg, IntPtr wParam, IntPtr lParam, bool bPost, IntPtr[] apMemory)
		{
			Func<long> oCall = () =>
			{
				try
				{
					object[] aoArgs = new object[] { Message.Create(hWnd, nMsg, wParam, lParam) };
					s_oWndProc.Invoke(oControl, aoArgs);
					return ((Message)aoArgs[0]).Result.ToInt64();
				}
				finally
				{
					if (apMemory != null)
					{
						Array.ForEach(apMemory, Marshal.FreeHGlobal);
					}
				}
			};
			if (bPost)
			{
				oControl.BeginInvoke(oCall);
				return 0;
			}
			if (!oControl.InvokeRequired)
			{
				return oCall();
			}
			// Not waited for once the program's message loop has ended: a thread still waiting when the process
			// ends is aborted, and under Mono that abort can kill the runtime.
			IAsyncResult oPending = oControl.BeginInvoke(oCall);
			while (!oPending.AsyncWaitHandle.WaitOne(250))
			{
				if (s_bEnded)
				{
					return 0;
				}
			}
			return (long)oControl.EndInvoke(oPending);
		}
	}

	public static class Kernel32
	{
		/// <summary>A handle for a library file beside the program, 0 (not found) otherwise; nothing is loaded.</summary>
		public static int LoadLibraryEx(string strFileName, int hFile, int nFlags)
		{
			string strPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strFileName);
			return File.Exists(strPath) ? strPath.GetHashCode() | 1 : 0;
		}
	}
}
