/* Stand-in for the Windows library user32, which Mono lacks: LockWindowUpdate does nothing and reports success. */
int LockWindowUpdate(int hwnd)
{
    (void)hwnd;
    return 1;
}
