namespace Velsavex.Util
{
	/// <summary>
	/// The ExitWindowsEx flag that DoExitWindows is given.
	/// </summary>
	public enum ShutdownAction
	{
		ShutDown = ShutdownLibWrap.Shutdown
	}
}
