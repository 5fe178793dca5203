/* Stand-in for winmm.dll, the Windows sound library, which Linux does not have.
   Build: gcc -shared -fPIC -o libwinmm.so winmm.c
   PlaySound stands in for the sound device: it plays nothing, but for a RIFF/WAVE file it
   prints "PlaySound <name>" and returns 1, as winmm does when it can play; else it returns 0. */
#include <stdio.h>
#include <string.h>

int PlaySound(const char *name, void *hmod, int flags)
{
    char head[12];
    FILE *f = name ? fopen(name, "rb") : NULL;
    int wave;

    (void)hmod;
    (void)flags;
    if (f == NULL)
        return 0;
    wave = fread(head, 1, sizeof head, f) == sizeof head
        && memcmp(head, "RIFF", 4) == 0 && memcmp(head + 8, "WAVE", 4) == 0;
    fclose(f);
    if (!wave)
        return 0;
    printf("PlaySound %s\n", name);
    fflush(stdout);
    return 1;
}
