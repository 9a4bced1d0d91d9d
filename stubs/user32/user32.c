/* Stand-in for Windows' user32.dll (built as libuser32.so beside the program; Mono finds it for
 * "user32.dll"). There are no windows here: FindWindow finds none, and SetForegroundWindow answers
 * as Windows does for a handle it is given. */
int FindWindow(const char *className, const char *windowName)
{
    (void)className;
    (void)windowName;
    return 0;
}

int SetForegroundWindow(int hwnd)
{
    return hwnd != 0;
}
