/* Stand-in for ExitWindowsEx of Windows' user32.dll, which Linux lacks. Machine power is a
   device and is not touched: the stand-in reports the request it got on standard output and
   answers success. The build puts it beside the programs as libuser32.so, where Mono finds it
   for [DllImport("user32.dll")]. */
#include <stdio.h>

int ExitWindowsEx(int flag, int reserved)
{
	static const char *actions[] = { "logoff", "shutdown", "reboot", "shutdown reboot" };
	printf("ExitWindowsEx: flag %d (%s)\n", flag, actions[flag & 3]);
	fflush(stdout);
	return 1;
}
