/* Stand-in of the one Windows user32.dll function the plug-ins declare (SetFocus), built as
   libuser32.so so that Mono finds it under the DLL's name on Linux. The CAD stand-in's main window
   takes no native focus: the call records the window handle and returns the one focused before,
   as SetFocus does. */
static void *focused;

void *SetFocus(void *hwnd)
{
    void *previous = focused;
    focused = hwnd;
    return previous;
}
