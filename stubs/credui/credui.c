/*
 * Stand-in for the Windows credential dialog (credui.dll, CredUIPromptForCredentialsW), for Mono
 * where credui.dll does not exist. Built with gcc into libcredui.so beside the assemblies.
 * It shows the caption and the message on the terminal (standard error) and reads the user name,
 * then the password, a line each, from standard input. An empty user name or the end of the input
 * is Annuler (ERROR_CANCELLED). Strings are UTF-16 with a NUL, cut to fit the caller's buffers as
 * the dialog's boxes would: the user name and password buffers hold userMax and passwordMax
 * characters.
 */
#include <stdio.h>
#include <termios.h>
#include <unistd.h>

typedef unsigned short wchar16;

typedef struct {
    int cbSize;
    void *hwndParent;
    const wchar16 *pszMessageText;
    const wchar16 *pszCaptionText;
    void *hbmBanner;
} CREDUI_INFOW;

#define NO_ERROR 0
#define ERROR_CANCELLED 1223

static void ecrire(const wchar16 *s)
{
    for (; s && *s; s++) {
        unsigned int c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) fputc(c, stderr);
        else if (c < 0x800) fprintf(stderr, "%c%c", 0xC0 | c >> 6, 0x80 | (c & 0x3F));
        else if (c < 0x10000) fprintf(stderr, "%c%c%c", 0xE0 | c >> 12, 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
        else fprintf(stderr, "%c%c%c%c", 0xF0 | c >> 18, 0x80 | (c >> 12 & 0x3F), 0x80 | (c >> 6 & 0x3F), 0x80 | (c & 0x3F));
    }
}

/* Reads one line of UTF-8 into at most max - 1 UTF-16 units and a NUL; -1 at the end of input. */
static int lire(wchar16 *dest, unsigned int max)
{
    unsigned char o;
    unsigned int n = 0, c = 0, reste = 0;
    ssize_t lu = 0;
    while ((lu = read(0, &o, 1)) == 1 && o != '\n') {
        if (o >= 0x80 && o < 0xC0 && reste) { c = c << 6 | (o & 0x3F); if (--reste) continue; }
        else if (o >= 0xF0) { c = o & 0x07; reste = 3; continue; }
        else if (o >= 0xE0) { c = o & 0x0F; reste = 2; continue; }
        else if (o >= 0xC0) { c = o & 0x1F; reste = 1; continue; }
        else if (o == '\r') continue;
        else c = o;
        if (c >= 0x10000 && n + 2 < max) {
            dest[n++] = 0xD800 + ((c - 0x10000) >> 10);
            dest[n++] = 0xDC00 + ((c - 0x10000) & 0x3FF);
        } else if (c < 0x10000 && n + 1 < max) dest[n++] = c;
    }
    if (max) dest[n] = 0;
    return lu != 1 && n == 0 ? -1 : (int)n;
}

int CredUIPromptForCredentialsW(CREDUI_INFOW *info, const char *target, void *reserved, int authError,
                                wchar16 *user, unsigned int userMax, wchar16 *password,
                                unsigned int passwordMax, int *save, unsigned int flags)
{
    struct termios avant, sans;
    int terminal = isatty(0) && tcgetattr(0, &avant) == 0, n;
    ecrire(info->pszCaptionText);
    fputc('\n', stderr);
    ecrire(info->pszMessageText);
    fputs("\nUtilisateur : ", stderr);
    if (lire(user, userMax) <= 0) return ERROR_CANCELLED;
    fputs("Mot de passe : ", stderr);
    if (terminal) { sans = avant; sans.c_lflag &= ~ECHO; tcsetattr(0, TCSANOW, &sans); }
    n = lire(password, passwordMax);
    if (terminal) { tcsetattr(0, TCSANOW, &avant); fputc('\n', stderr); }
    if (save) *save = 0;
    return n < 0 ? ERROR_CANCELLED : NO_ERROR;
}
