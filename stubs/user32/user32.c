/* Stand-in for the Windows user32.dll (window manager) functions the programs call: there is no
   Windows desktop here. Windows are handled by Mono's Windows Forms; these calls act on no window
   and no message reaches another program. */
#include <stddef.h>

/* No shell desktop window: the null handle. */
void *GetShellWindow(void) { return NULL; }

/* Nothing is re-parented: no previous parent. */
void *SetParent(void *hWndChild, void *hWndNewParent) { return NULL; }

/* The window's visibility is not changed: it was not visible before. */
int ShowWindow(void *hWnd, int nCmdShow) { return 0; }

/* A message id in the range of registered messages (0xC000-0xFFFF); the same text gives the same
   id in every process. */
int RegisterWindowMessage(const char *message)
{
    unsigned int hash = 5381;
    for (; message != NULL && *message != '\0'; message++)
        hash = hash * 33 + (unsigned char)*message;
    return 0xC000 + (int)(hash % 0x4000);
}

/* No window receives posted messages here: the post fails. */
int PostMessage(void *hWnd, int msg, void *wParam, void *lParam) { return 0; }
