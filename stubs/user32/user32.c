/*
 * Stand-in for the Windows user32.dll functions the tools call to dock and place their windows
 * (SetParent, GetWindowRect). Mono looks for "user32.dll" as libuser32.so beside the calling
 * assembly. It answers as a machine without the host's window would: SetParent changes nothing
 * and returns 0 (no previous parent), GetWindowRect reports failure (0), so the tools take their
 * default positions. The A/W names cover declarations with a character set.
 */
#include <stddef.h>

typedef struct { int left, top, right, bottom; } RECT;

void *SetParent(void *child, void *newParent) { (void)child; (void)newParent; return NULL; }
void *SetParentA(void *child, void *newParent) { return SetParent(child, newParent); }
void *SetParentW(void *child, void *newParent) { return SetParent(child, newParent); }

int GetWindowRect(void *window, RECT *rect) { (void)window; (void)rect; return 0; }
int GetWindowRectA(void *window, RECT *rect) { return GetWindowRect(window, rect); }
int GetWindowRectW(void *window, RECT *rect) { return GetWindowRect(window, rect); }
