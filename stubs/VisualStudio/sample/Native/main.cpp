#include <windows.h>
#include "resource.h"

static INT_PTR CALLBACK AboutProc(HWND dialog, UINT message, WPARAM wParam, LPARAM)
{
    if (message == WM_COMMAND && LOWORD(wParam) == IDOK)
    {
        EndDialog(dialog, IDOK);
        return TRUE;
    }
    return message == WM_INITDIALOG;
}

int WINAPI wWinMain(HINSTANCE instance, HINSTANCE, LPWSTR, int)
{
    wchar_t title[64], hello[64];
    LoadStringW(instance, IDS_APP_TITLE, title, 64);
    LoadStringW(instance, IDS_HELLO, hello, 64);
    MessageBoxW(nullptr, hello, title, MB_OK);
    return (int)DialogBoxW(instance, MAKEINTRESOURCEW(IDD_ABOUT), nullptr, AboutProc);
}
