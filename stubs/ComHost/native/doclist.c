/* Native stand-in for the device's document list, doclist.dll!DocList_Create, and the coredll calls
 * of 015 (LocalAlloc, LocalFree, SetWindowPos, SetWindowLong, SetParent; DestroyWindow is
 * in comhost.c). Memory is this process's heap; the window calls forward through comhost.c's slot
 * table to the managed ComHost.DocList (slots 40-43). Built into libcomhost.so with comhost.c. */
#include <stdint.h>
#include <stdlib.h>

typedef intptr_t P;
P comhost_call(int slot, P a, P b, P c, P d, P e, P f);

void *LocalAlloc(int flags, int size) { return flags & 0x40 ? calloc(1, size) : malloc(size); }
void *LocalFree(void *memory) { free(memory); return NULL; }

int SetWindowPos(P hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    int args[] = { after, x, y, cx, cy, flags }; /* seven arguments: the slot takes six */
    return comhost_call(40, hwnd, (P)args, 0, 0, 0, 0);
}
int32_t SetWindowLong(P hwnd, uint32_t index, int32_t value) { return comhost_call(41, hwnd, (int32_t)index, value, 0, 0, 0); }
P SetParent(P child, P parent) { return comhost_call(42, child, parent, 0, 0, 0, 0); }
P DocList_Create(void *create) { return comhost_call(43, (P)create, 0, 0, 0, 0, 0); }
