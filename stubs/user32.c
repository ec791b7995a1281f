/* Stand-in for user32 under Mono on Linux: ReleaseCapture and SendMessage as Form1 declares them.
 * Moving the window is the host system's work; these only return as Windows does for Form1's calls. */
int ReleaseCapture(void)
{
    return 1;
}

int SendMessage(void *hWnd, int msg, int wParam, int lParam)
{
    return 0;
}
