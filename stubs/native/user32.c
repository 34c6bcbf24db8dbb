/* Stand-in for the two calls of Windows' user32.dll that the add-in makes, loaded by Mono. There
 * are no native child windows here: the explorer form stays a top-level window. */
int SetParent(int child, int newParent)
{
    return 0;
}

long long SetWindowLongW(int hwnd, int index, int newLong)
{
    return 0;
}
