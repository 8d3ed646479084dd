/* Stand-in for the Windows user32.dll calls of the 24-7 Manager (RegisterWindowMessage,
   SendMessage, SetForegroundWindow, FlashWindowEx), built as libuser32.so for Mono. There is no
   Windows message system here: registered messages get the numbers Windows gives them (one per
   name, from 0xC000), and sending a message or flashing/raising a window does nothing. */
#include <string.h>
#include <wchar.h>

#define MAX_MESSAGES 256

static char names[MAX_MESSAGES][128];
static int count = 0;

static unsigned int register_name(const char *name)
{
    int i;
    for (i = 0; i < count; i++)
        if (strcmp(names[i], name) == 0)
            return 0xC000 + i;
    if (count == MAX_MESSAGES)
        return 0;
    strncpy(names[count], name, sizeof(names[count]) - 1);
    return 0xC000 + count++;
}

unsigned int RegisterWindowMessageA(const char *name) { return register_name(name); }
unsigned int RegisterWindowMessage(const char *name) { return register_name(name); }

/* UTF-16 names: ASCII message names are narrowed to one byte per character. */
unsigned int RegisterWindowMessageW(const unsigned short *name)
{
    char narrow[128];
    int i;
    for (i = 0; i < 127 && name[i]; i++)
        narrow[i] = (char)name[i];
    narrow[i] = 0;
    return register_name(narrow);
}

long SendMessage(void *hwnd, unsigned int msg, void *wparam, void *lparam) { return 0; }
long SendMessageA(void *hwnd, unsigned int msg, void *wparam, void *lparam) { return 0; }
long SendMessageW(void *hwnd, unsigned int msg, void *wparam, void *lparam) { return 0; }
int SetForegroundWindow(void *hwnd) { return 0; }
int FlashWindowEx(void *info) { return 0; }
