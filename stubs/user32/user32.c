/* Stand-in for the two Windows user32 calls the programs make to add "About" to a window's
 * system menu: GetSystemMenu and AppendMenu(A). Built as libuser32.so beside each exe, which
 * Mono loads for Lib "user32" / "user32.dll". It keeps one menu per window, its items in order;
 * there is no real system menu on X11, so nothing is drawn. */
#include <stdint.h>
#include <string.h>

#define MAX_MENUS 32
#define MAX_ITEMS 32

typedef struct {
    intptr_t window;
    int count;
    unsigned int flags[MAX_ITEMS];
    uintptr_t ids[MAX_ITEMS];
} menu_t;

static menu_t menus[MAX_MENUS];
static int menu_count;

/* The handle of a window's system menu is its index + 1; bRevert drops the appended items. */
intptr_t GetSystemMenu(intptr_t hwnd, int bRevert)
{
    int i;
    for (i = 0; i < menu_count; i++)
        if (menus[i].window == hwnd)
            break;
    if (i == menu_count) {
        if (menu_count == MAX_MENUS)
            return 0;
        menus[menu_count].window = hwnd;
        menus[menu_count++].count = 0;
    }
    if (bRevert) {
        menus[i].count = 0;
        return 0;
    }
    return i + 1;
}

static int append(intptr_t hMenu, unsigned int uFlags, uintptr_t uIDNewItem)
{
    menu_t *m;
    if (hMenu < 1 || hMenu > menu_count)
        return 0;
    m = &menus[hMenu - 1];
    if (m->count == MAX_ITEMS)
        return 0;
    m->flags[m->count] = uFlags;
    m->ids[m->count++] = uIDNewItem;
    return 1;
}

int AppendMenuA(intptr_t hMenu, unsigned int uFlags, uintptr_t uIDNewItem, const char *lpNewItem)
{
    return append(hMenu, uFlags, uIDNewItem);
}

int AppendMenu(intptr_t hMenu, unsigned int uFlags, uintptr_t uIDNewItem, const char *lpNewItem)
{
    return append(hMenu, uFlags, uIDNewItem);
}
