/* Stand-in for the Windows MAPI32.DLL and the mail program behind it: only MAPISendMail (Simple MAPI),
   which 002_Lead calls to mail images. No mail program can be had here, so the message is written, with
   its attachments (base64, each with its path in X-Attachment-Path), as a MIME message file
   <date>-<time>-<pid>-<n>.eml into the outbox folder: $MAPI_OUTBOX, else $XDG_DATA_HOME/MAPI32/Outbox,
   else ~/.local/share/MAPI32/Outbox. MAPI_DIALOG asks to show the message; here it is written at once.
   Strings arrive as UTF-8 (mono marshals CharSet.Ansi so on Linux); ULONG is 32 bits, as on Windows. */
#include <errno.h>
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

typedef unsigned int ULONG;
typedef struct { ULONG ulReserved, ulRecipClass; char *lpszName, *lpszAddress; ULONG ulEIDSize; void *lpEntryID; } MapiRecipDesc;
typedef struct { ULONG ulReserved, flFlags, nPosition; char *lpszPathName, *lpszFileName; void *lpFileType; } MapiFileDesc;
typedef struct {
    ULONG ulReserved;
    char *lpszSubject, *lpszNoteText, *lpszMessageType, *lpszDateReceived, *lpszConversationID;
    ULONG flFlags;
    MapiRecipDesc *lpOriginator;
    ULONG nRecipCount;
    MapiRecipDesc *lpRecips;
    ULONG nFileCount;
    MapiFileDesc *lpFiles;
} MapiMessage;

#define SUCCESS_SUCCESS 0
#define MAPI_E_FAILURE 2
#define MAPI_E_ATTACHMENT_NOT_FOUND 11
#define BOUNDARY "=_mapi32_outbox_part"

static int make_dirs(char *path)                 /* mkdir -p */
{
    for (char *p = path + 1; *p; p++)
        if (*p == '/') { *p = 0; mkdir(path, 0755); *p = '/'; }
    return mkdir(path, 0755) == 0 || errno == EEXIST;
}

static const char *base_name(const char *path)
{
    const char *slash = strrchr(path, '/'), *back = strrchr(path, '\\');
    if (back > slash) slash = back;
    return slash ? slash + 1 : path;
}

static void base64(FILE *out, FILE *in)
{
    static const char digits[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/";
    unsigned char b[57];
    size_t n;
    while ((n = fread(b, 1, sizeof b, in)) > 0) {
        for (size_t i = 0; i < n; i += 3) {
            unsigned v = b[i] << 16 | (i + 1 < n ? b[i + 1] << 8 : 0) | (i + 2 < n ? b[i + 2] : 0);
            fputc(digits[v >> 18], out);
            fputc(digits[(v >> 12) & 63], out);
            fputc(i + 1 < n ? digits[(v >> 6) & 63] : '=', out);
            fputc(i + 2 < n ? digits[v & 63] : '=', out);
        }
        fputc('\n', out);
    }
}

static void recipients(FILE *out, const MapiMessage *m, ULONG cls, const char *header)
{
    int first = 1;
    for (ULONG i = 0; i < m->nRecipCount; i++) {
        const MapiRecipDesc *r = &m->lpRecips[i];
        if (r->ulRecipClass != cls) continue;
        const char *address = r->lpszAddress ? r->lpszAddress : "";
        if (strncmp(address, "SMTP:", 5) == 0) address += 5;
        fprintf(out, "%s%s <%s>", first ? header : ", ", r->lpszName ? r->lpszName : "", address);
        first = 0;
    }
    if (!first) fputc('\n', out);
}

ULONG MAPISendMail(void *session, void *uiParam, MapiMessage *m, ULONG flags, ULONG reserved)
{
    (void)session; (void)uiParam; (void)flags; (void)reserved;
    if (!m) return MAPI_E_FAILURE;
    for (ULONG i = 0; i < m->nFileCount; i++)
        if (!m->lpFiles[i].lpszPathName || access(m->lpFiles[i].lpszPathName, R_OK) != 0) return MAPI_E_ATTACHMENT_NOT_FOUND;

    char dir[4096], name[4200];
    const char *env = getenv("MAPI_OUTBOX"), *data = getenv("XDG_DATA_HOME"), *home = getenv("HOME");
    if (env && *env) snprintf(dir, sizeof dir, "%s", env);
    else if (data && *data) snprintf(dir, sizeof dir, "%s/MAPI32/Outbox", data);
    else snprintf(dir, sizeof dir, "%s/.local/share/MAPI32/Outbox", home ? home : ".");
    if (!make_dirs(dir)) return MAPI_E_FAILURE;

    time_t now = time(NULL);
    char stamp[32], date[64];
    strftime(stamp, sizeof stamp, "%Y%m%d-%H%M%S", localtime(&now));
    strftime(date, sizeof date, "%a, %d %b %Y %H:%M:%S %z", localtime(&now));
    int fd = -1;
    for (int n = 1; fd < 0 && n < 1000; n++) {
        snprintf(name, sizeof name, "%s/%s-%d-%d.eml", dir, stamp, (int)getpid(), n);
        fd = open(name, O_WRONLY | O_CREAT | O_EXCL, 0644);
    }
    FILE *out = fd < 0 ? NULL : fdopen(fd, "w");
    if (!out) return MAPI_E_FAILURE;

    fprintf(out, "Date: %s\n", date);
    if (m->lpOriginator && m->lpOriginator->lpszAddress) fprintf(out, "From: %s\n", m->lpOriginator->lpszAddress);
    recipients(out, m, 1, "To: ");
    recipients(out, m, 2, "Cc: ");
    recipients(out, m, 3, "Bcc: ");
    fprintf(out, "Subject: %s\nMIME-Version: 1.0\nContent-Type: multipart/mixed; boundary=\"" BOUNDARY "\"\n\n", m->lpszSubject ? m->lpszSubject : "");
    fprintf(out, "--" BOUNDARY "\nContent-Type: text/plain; charset=utf-8\n\n%s\n", m->lpszNoteText ? m->lpszNoteText : "");
    for (ULONG i = 0; i < m->nFileCount; i++) {
        const MapiFileDesc *f = &m->lpFiles[i];
        const char *file = f->lpszFileName && *f->lpszFileName ? f->lpszFileName : base_name(f->lpszPathName);
        fprintf(out, "--" BOUNDARY "\nContent-Type: application/octet-stream; name=\"%s\"\n"
                     "Content-Disposition: attachment; filename=\"%s\"\nContent-Transfer-Encoding: base64\n"
                     "X-Attachment-Path: %s\n\n", file, file, f->lpszPathName);
        FILE *in = fopen(f->lpszPathName, "rb");
        if (in) { base64(out, in); fclose(in); }
    }
    fprintf(out, "--" BOUNDARY "--\n");
    return fclose(out) == 0 ? SUCCESS_SUCCESS : MAPI_E_FAILURE;
}
