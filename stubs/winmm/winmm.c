/*
 * Stand-in for the Windows media player calls that EasyCity's Form1 declares: mciSendStringA
 * (winmm.dll) and GetShortPathNameA (kernel32). There is no sound device here, so "playing" is a
 * line in a log: standard error, or the file that the environment variable MCI_PROTOKOLL names.
 * Mono loads this library in place of the Windows DLLs through the dllmap entries in App.config.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define MCIERR_UNRECOGNIZED_COMMAND 261
#define MCIERR_INVALID_DEVICE_NAME 263
#define MCIERR_FILE_NOT_FOUND 275
#define MCIERR_DUPLICATE_ALIAS 289
#define MAX_GERAETE 16

static struct { char alias[128]; char datei[1200]; } geraet[MAX_GERAETE];

/* Whether a file exists; the program's backslashes count as slashes. */
static int gibt_es(const char *pfad)
{
    char p[1024];
    size_t i;
    snprintf(p, sizeof p, "%s", pfad);
    for (i = 0; p[i]; i++)
        if (p[i] == '\\') p[i] = '/';
    return access(p, F_OK) == 0;
}

static void protokoll(const char *befehl, int ergebnis, const char *datei)
{
    const char *name = getenv("MCI_PROTOKOLL");
    FILE *f = name && *name ? fopen(name, "a") : stderr;
    if (!f) return;
    fprintf(f, "mciSendString: %s = %d%s%s\n", befehl, ergebnis, datei ? " spielt " : "", datei ? datei : "");
    if (f != stderr) fclose(f); else fflush(f);
}

static int finde(const char *alias)
{
    int i;
    for (i = 0; i < MAX_GERAETE; i++)
        if (geraet[i].alias[0] && strcmp(geraet[i].alias, alias) == 0) return i;
    return -1;
}

int GetShortPathNameA(const char *lang, char *kurz, int laenge)
{
    int n = (int)strlen(lang);
    if (!gibt_es(lang)) return 0;
    if (n + 1 > laenge) return n + 1;
    memcpy(kurz, lang, n + 1);
    return n;
}

static int ausfuehren(const char *befehl, const char **datei)
{
    char verb[16], rest[1200], alias[128];
    char *p;
    int i;
    if (sscanf(befehl, "%15s %1199[^\n]", verb, rest) != 2) return MCIERR_UNRECOGNIZED_COMMAND;
    if (strcmp(verb, "open") == 0) {
        /* open <file> type MPEGVideo alias <name> */
        p = strstr(rest, " alias ");
        if (!p || sscanf(p + 7, "%127s", alias) != 1) return MCIERR_UNRECOGNIZED_COMMAND;
        *p = 0;
        if ((p = strstr(rest, " type ")) != NULL) *p = 0;
        if (finde(alias) >= 0) return MCIERR_DUPLICATE_ALIAS;
        if (!gibt_es(rest)) return MCIERR_FILE_NOT_FOUND;
        for (i = 0; i < MAX_GERAETE && geraet[i].alias[0]; i++) ;
        if (i == MAX_GERAETE) return MCIERR_DUPLICATE_ALIAS;
        snprintf(geraet[i].alias, sizeof geraet[i].alias, "%s", alias);
        snprintf(geraet[i].datei, sizeof geraet[i].datei, "%s", rest);
        return 0;
    }
    sscanf(rest, "%127s", alias);
    if (strcmp(verb, "play") && strcmp(verb, "pause") && strcmp(verb, "stop") && strcmp(verb, "close"))
        return MCIERR_UNRECOGNIZED_COMMAND;
    if ((i = finde(alias)) < 0) return MCIERR_INVALID_DEVICE_NAME;
    if (strcmp(verb, "play") == 0) *datei = geraet[i].datei;
    if (strcmp(verb, "close") == 0) geraet[i].alias[0] = 0;
    return 0;
}

int mciSendStringA(const char *befehl, char *antwort, int laenge, void *fenster)
{
    const char *datei = NULL;
    int ergebnis = ausfuehren(befehl, &datei);
    (void)antwort; (void)laenge; (void)fenster;
    protokoll(befehl, ergebnis, datei);
    return ergebnis;
}
