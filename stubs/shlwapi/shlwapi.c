/* Stand-in for the Windows shlwapi.dll: only PathCompactPathEx, which 002_Lead calls (AnnotationsControl,
   ApplicationEnvironment) to shorten a path for a caption. Strings arrive as UTF-8 (mono marshals CharSet.Auto
   as UTF-8 on Linux); cchMax counts characters including the terminating null, as on Windows. */
#include <string.h>

static int chars(const char *s, int bytes)      /* UTF-8 characters in the first bytes of s */
{
    int n = 0;
    for (int i = 0; i < bytes; i++)
        if ((s[i] & 0xC0) != 0x80) n++;
    return n;
}

static int bytes_for(const char *s, int count)  /* bytes of the first count characters of s */
{
    int i = 0;
    while (s[i] && count > 0) {
        i++;
        while ((s[i] & 0xC0) == 0x80) i++;
        count--;
    }
    return i;
}

/* Keeps the start of the path, then "...", then the file name ("/home/.../shot.jpg"); when even the
   file name does not fit, its start is kept with "..." appended. */
int PathCompactPathEx(char *out, const char *src, unsigned int cchMax, unsigned int flags)
{
    (void)flags;
    if (!out || !src || cchMax == 0) return 0;
    int len = (int)strlen(src), max = (int)cchMax - 1;
    if (chars(src, len) <= max) { strcpy(out, src); return 1; }
    const char *name = src + len;
    while (name > src && name[-1] != '/' && name[-1] != '\\') name--;
    if (name > src) name--;                       /* keep the separator before the file name */
    int nameChars = chars(name, (int)strlen(name));
    if (max <= 3) { out[0] = 0; strncat(out, "...", max); return 1; }
    if (nameChars + 3 >= max) {
        int b = bytes_for(src + (name - src) + (*name == '/' || *name == '\\'), max - 3);
        memcpy(out, name + (*name == '/' || *name == '\\'), b);
        strcpy(out + b, "...");
        return 1;
    }
    int b = bytes_for(src, max - 3 - nameChars);
    memcpy(out, src, b);
    strcpy(out + b, "...");
    strcat(out, name);
    return 1;
}

int PathCompactPathExA(char *out, const char *src, unsigned int cchMax, unsigned int flags)
{
    return PathCompactPathEx(out, src, cchMax, flags);
}
