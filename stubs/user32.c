/* Stand-in for user32's LockWindowUpdate, which MsDatEditor declares with Lib "user32". There is
   no Windows DLL here, so this library only reports success, as the real call does; window
   updates are not locked. Built into libuser32.so beside the program by its build file. */
int LockWindowUpdate(void *hwndLock)
{
    return 1;
}
