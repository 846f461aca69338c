/* Stand-in for Windows' user32.dll, built as libuser32.so for Mono. It holds only what the
 * program calls. The file list has no system image list here, so SendMessage does nothing. */

int SendMessage(void *hwnd, int msg, int wparam, int lparam)
{
    (void)hwnd;
    (void)msg;
    (void)wparam;
    (void)lparam;
    return 0;
}

int DestroyIcon(int icon)
{
    (void)icon;
    return 1;
}
