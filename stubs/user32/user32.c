/* Stand-in for Windows' user32.dll and the logging program's window (class "TThwin"), for Mono on
 * Linux: built into libuser32.so beside the program. The environment variable TTHWIN_QSO names a
 * text file holding the logged contact's lines. While it exists, FindWindow("TThwin", NULL) answers
 * the window's handle, and SendMessage(handle, WM_COPYDATA, requester, {dwData = 115}) answers with
 * WM_COPYDATA to the requester carrying the file's lines joined by CRLF. Mono's X11 driver takes an
 * X ClientMessage of type "_SWF_PostMessageAtom" as a posted message. Any other call answers 0. */
#define _GNU_SOURCE
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include <X11/Xlib.h>

#define TTHWIN ((intptr_t)0x7448)
#define WM_COPYDATA 0x4A

typedef struct { intptr_t dwData; int cbData; char *lpData; } COPYDATASTRUCT;

static Display *display;
static void *reply;
static size_t reply_size;

intptr_t FindWindow(const char *class_name, const char *window_name)
{
    const char *path = getenv("TTHWIN_QSO");
    FILE *f;
    if (class_name == NULL || strcmp(class_name, "TThwin") != 0 || path == NULL || (f = fopen(path, "r")) == NULL)
        return 0;
    fclose(f);
    return TTHWIN;
}

/* The reply crosses the X server as 32-bit values, so it is kept below 2 GiB until the next request. */
static COPYDATASTRUCT *low_alloc(size_t size)
{
    if (reply != NULL)
        munmap(reply, reply_size);
    reply = NULL;
    reply_size = size;
    for (uintptr_t hint = 0x10000000; hint < 0x80000000; hint += 0x1000000) {
        void *p = mmap((void *)hint, size, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_FIXED_NOREPLACE, -1, 0);
        if (p != MAP_FAILED) {
            reply = p;
            break;
        }
    }
    return reply;
}

intptr_t SendMessage(intptr_t hwnd, int msg, intptr_t wparam, COPYDATASTRUCT *request)
{
    const char *path = getenv("TTHWIN_QSO");
    char line[1024];
    FILE *f;
    if (hwnd != TTHWIN || msg != WM_COPYDATA || request == NULL || request->dwData != 115 || path == NULL || (f = fopen(path, "r")) == NULL)
        return 0;
    fseek(f, 0, SEEK_END);
    long size = ftell(f);
    rewind(f);
    /* Each LF may become CRLF, and the text ends in a NUL. */
    COPYDATASTRUCT *cds = low_alloc(sizeof(COPYDATASTRUCT) + 2 * size + 1);
    if (cds == NULL) {
        fclose(f);
        return 0;
    }
    char *text = (char *)(cds + 1);
    text[0] = '\0';
    for (int first = 1; fgets(line, sizeof line, f) != NULL; first = 0) {
        line[strcspn(line, "\r\n")] = '\0';
        if (!first)
            strcat(text, "\r\n");
        strcat(text, line);
    }
    fclose(f);
    cds->dwData = 115;
    cds->cbData = strlen(text) + 1;
    cds->lpData = text;

    if (display == NULL && (display = XOpenDisplay(NULL)) == NULL)
        return 0;
    XEvent event = {0};
    event.xclient.type = ClientMessage;
    event.xclient.window = (Window)wparam;
    event.xclient.message_type = XInternAtom(display, "_SWF_PostMessageAtom", False);
    event.xclient.format = 32;
    event.xclient.data.l[0] = wparam;
    event.xclient.data.l[1] = WM_COPYDATA;
    event.xclient.data.l[2] = TTHWIN;
    event.xclient.data.l[3] = (long)(intptr_t)cds;
    XSendEvent(display, (Window)wparam, False, NoEventMask, &event);
    XFlush(display);
    return 1;
}
