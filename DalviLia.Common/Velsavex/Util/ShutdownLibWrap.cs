using System;
using System.Runtime.InteropServices;
using System.Diagnostics;

namespace Velsavex.Util
{
	/// <summary>
	/// Class to shut down computer or restart computer.
	/// </summary>
	public class ShutdownLibWrap
	{
		/// <summary>
		/// ExitWindowsEx flag values. Logoff is 0, so it applies whenever no other action bit is
		/// set; Force, Poweroff and ForceIfHung are OR-ed onto an action, e.g. Reboot | Force = 6.
		/// </summary>
		public const int Logoff   = 0;
		public const int Shutdown = 1;
		public const int Reboot   = 2;
		public const int Force    = 4;
		public const int Poweroff = 8;
		public const int ForceIfHung = 16;

		/// <summary>
		/// For Windows95/98/Me
		/// </summary>
		[ DllImport( "user32.dll", SetLastError=true ) ]
		private static extern bool ExitWindowsEx( int flag, int reserved ); 

		/// <summary>
		/// For WindowsNT
		/// </summary>
		[ DllImport( "advapi32.dll", SetLastError=true ) ]
		private static extern bool OpenProcessToken(
			IntPtr ProcessHandle, 
			int DesiredAccess, 
			ref IntPtr TokenHandle );

		[ DllImport( "advapi32.dll", SetLastError=true ) ]
		private static extern bool LookupPrivilegeValue( 
			string lpSystemName,
			string lpName,
			ref long lpLuid );
		
		[ DllImport( "advapi32.dll", SetLastError=true ) ]
		private static extern bool AdjustTokenPrivileges(
			IntPtr TokenHandle,
			bool DisableAllPrivileges,
			ref TOKEN_PRIVILEGES NewState,
			int BufferLength,
			IntPtr PreviousState,
			IntPtr ReturnLength );

		[ DllImport( "kernel32.dll", SetLastError=true ) ]
		private static extern bool CloseHandle( IntPtr hObject );

		/// <summary>
		/// For WindowsNT
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack=4)]
		public struct LUID_AND_ATTRIBUTES 
		{
			/// <summary>
			/// The native LUID is two 32-bit parts, held here as one 64-bit value as
			/// LookupPrivilegeValue fills it.
			/// </summary>
			public long Luid;
			public int Attributes;
		}

		/// <summary>
		/// For WindowsNT
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack=4)]
		public struct TOKEN_PRIVILEGES 
		{
			public int PrivilegeCount;
			/// <summary>
			/// Only one entry is declared, so PrivilegeCount must stay 1.
			/// </summary>
			public LUID_AND_ATTRIBUTES Privileges;
		}

		/// <summary>
		/// Calls ExitWindowsEx of USER32.DLL.
		/// </summary>
		/// <param name="flag">
		/// A combination of following values.
		/// 0    ... Logs off.
		/// 1    ... Shuts down.
		/// 2    ... Reboots.
		/// 4    ... Forces processes to termiate. On Windows NT, specifying it causes the system to log off immediately after a shutdown message is sent. 
		/// 8    ... Powers off the system. On Windows NT, the system shuts down and then powers off.
		/// 16   ... Forces processes to terminate if they do not respond to the WM_QUERYENDSESSION or WM_ENDSESSION message within the timeout interval. On Windows NT, the ForceIfHung flag is ignored.
		/// </param> 
		/// <returns>If the function succeeds, the return value is nonzero.</returns>
		public static bool DoExitWindows( int flag )
		{
			try
			{
				// On NT the process must enable SeShutdownPrivilege before ExitWindowsEx can shut
				// down or reboot.
				if( Environment.OSVersion.Platform == PlatformID.Win32NT )
				{
					// On NT
					SetShutdownPrivilege();
				}
				else if( Environment.OSVersion.Platform == PlatformID.Win32Windows &&
					( flag & Force ) == Force )
				{
					// On 9x
					KillExplorer();
				}
			}
			catch
			{
				// If the preparation throws, ExitWindowsEx is never called and the caller only
				// gets false.
				return false;
			}

			// Reached on every platform, including ones neither branch handles.
			bool ret = ExitWindowsEx( flag, 0 );

			return ret;
		}

		/// <summary>
		/// Sets shutdown privilege to this process.
		/// </summary>
		private static void SetShutdownPrivilege()
		{
			IntPtr myProcess = Process.GetCurrentProcess().Handle;
			IntPtr token = IntPtr.Zero;

			// TOKEN_ADJUST_PRIVILEGES is needed to enable the privilege; TOKEN_QUERY is requested
			// with it.
			if( !OpenProcessToken( 
					myProcess, 
					( 0x0020 /*TOKEN_ADJUST_PRIVILEGES*/ | 0x0008 /*TOKEN_QUERY*/ ),
					ref token ))
			{
				throw new Exception("OpenProcessToken");
			}

			// The token is closed however the privilege steps end.
			try
			{
				long luidValue = 0;
				if( !LookupPrivilegeValue( null, "SeShutdownPrivilege", ref luidValue ) )
				{
					throw new Exception("LookupPrivilegeValue");
				}
				
				TOKEN_PRIVILEGES tokenPriv = new TOKEN_PRIVILEGES();
				tokenPriv.PrivilegeCount = 1;
				tokenPriv.Privileges.Luid = luidValue;
				tokenPriv.Privileges.Attributes = 0x00000002; // SE_PRIVILEGE_ENABLED
				// BufferLength 0 and null PreviousState mean the previous privilege state is not
				// returned.
				if( !AdjustTokenPrivileges( token, false, ref tokenPriv, 0, IntPtr.Zero, IntPtr.Zero ))
				{
					throw new Exception("AdjustTokenPrivileges");
				}
			}
			finally
			{
				CloseHandle( token );
			}
		}

		/// <summary>
		/// Kills explorer.exe process.
		/// </summary>
		private static void KillExplorer()
		{
			if( Environment.OSVersion.Platform == PlatformID.Win32Windows )
			{
				Process[] ps = Process.GetProcesses();
				foreach( Process p in ps )
				{
					// On 98, filename is displayed with double quotation
					// marks such as ""explorer.exe"".
					// On Me, filename is not displayed with double quotation
					// marks such as explorer.exe.
					if( p.ProcessName.StartsWith( "explorer" ) )
					{
						p.Kill();
					}
				}
			}
		}
	}
}
