/* Stand-in for the Windows registry API (advapi32.dll), built as libadvapi32.so.
   Only the four functions Registry.vb calls. The registry is a folder tree below
   $REGISTRY_ROOT: a key is a folder (HKEY_LOCAL_MACHINE/SYSTEM/...), a value a file
   holding the value's text (string values only). */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259
#define REG_SZ 1
#define MAX_KEYS 1024

static char *offen[MAX_KEYS]; /* open keys: handle n is offen[n - 1] */

static const char *wurzel(int hkey)
{
    switch ((unsigned int)hkey) {
    case 0x80000000u: return "HKEY_CLASSES_ROOT";
    case 0x80000001u: return "HKEY_CURRENT_USER";
    case 0x80000002u: return "HKEY_LOCAL_MACHINE";
    case 0x80000003u: return "HKEY_USERS";
    case 0x80000005u: return "HKEY_CURRENT_CONFIG";
    }
    return NULL;
}

/* folder of a key handle, or NULL */
static const char *pfad(int hkey)
{
    static char buf[4096];
    const char *name = wurzel(hkey);
    const char *root = getenv("REGISTRY_ROOT");
    if (name) {
        snprintf(buf, sizeof buf, "%s/%s", root ? root : ".", name);
        return buf;
    }
    if (hkey > 0 && hkey <= MAX_KEYS)
        return offen[hkey - 1];
    return NULL;
}

static int ist_ordner(const char *p)
{
    DIR *d = opendir(p);
    if (!d)
        return 0;
    closedir(d);
    return 1;
}

int RegOpenKeyA(int hkey, const char *subkey, int *result)
{
    const char *basis = pfad(hkey);
    char *p;
    size_t n;
    int i;
    *result = 0;
    if (!basis)
        return ERROR_INVALID_HANDLE;
    n = strlen(basis) + (subkey ? strlen(subkey) : 0) + 2;
    p = malloc(n);
    snprintf(p, n, "%s/%s", basis, subkey ? subkey : "");
    for (char *c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    if (!ist_ordner(p)) {
        free(p);
        return ERROR_FILE_NOT_FOUND;
    }
    for (i = 0; i < MAX_KEYS; i++)
        if (!offen[i]) {
            offen[i] = p;
            *result = i + 1;
            return ERROR_SUCCESS;
        }
    free(p);
    return ERROR_FILE_NOT_FOUND;
}

int RegCloseKey(int hkey)
{
    if (hkey <= 0 || hkey > MAX_KEYS || !offen[hkey - 1])
        return ERROR_INVALID_HANDLE;
    free(offen[hkey - 1]);
    offen[hkey - 1] = NULL;
    return ERROR_SUCCESS;
}

static int nur_ordner(const struct dirent *e)
{
    return e->d_type == DT_DIR && strcmp(e->d_name, ".") && strcmp(e->d_name, "..");
}

int RegEnumKeyA(int hkey, int index, char *name, int size)
{
    const char *p = pfad(hkey);
    struct dirent **liste;
    int n, i, rc = ERROR_NO_MORE_ITEMS;
    if (!p)
        return ERROR_INVALID_HANDLE;
    n = scandir(p, &liste, nur_ordner, alphasort);
    if (n < 0)
        return ERROR_INVALID_HANDLE;
    if (index >= 0 && index < n) {
        if ((int)strlen(liste[index]->d_name) + 1 > size)
            rc = ERROR_MORE_DATA;
        else {
            strcpy(name, liste[index]->d_name);
            rc = ERROR_SUCCESS;
        }
    }
    for (i = 0; i < n; i++)
        free(liste[i]);
    free(liste);
    return rc;
}

int RegQueryValueExA(int hkey, const char *value, int reserved, int *type, char *data, int *size)
{
    const char *p = pfad(hkey);
    char datei[4096], text[4096];
    size_t n;
    FILE *f;
    (void)reserved;
    if (!p)
        return ERROR_INVALID_HANDLE;
    snprintf(datei, sizeof datei, "%s/%s", p, value ? value : "");
    f = fopen(datei, "r");
    if (!f || ist_ordner(datei)) {
        if (f)
            fclose(f);
        return ERROR_FILE_NOT_FOUND;
    }
    n = fread(text, 1, sizeof text - 1, f);
    fclose(f);
    while (n > 0 && (text[n - 1] == '\n' || text[n - 1] == '\r'))
        n--;
    text[n] = 0;
    if (type)
        *type = REG_SZ;
    if (data && *size < (int)n + 1) {
        *size = (int)n + 1;
        return ERROR_MORE_DATA;
    }
    if (data)
        memcpy(data, text, n + 1);
    *size = (int)n + 1;
    return ERROR_SUCCESS;
}
