/* Stand-in for winmm.dll, the Windows sound library, which Linux does not have.
   Build: gcc -shared -fPIC -o libwinmm.so winmm.c
   PlaySound stands in for the sound device: it plays nothing, but for a RIFF/WAVE image in
   memory (SND_MEMORY) it prints "PlaySound <size>-byte WAVE from memory", the size from the
   RIFF header, and returns 1, as winmm does when it can play; else it returns 0. */
#include <stdio.h>
#include <string.h>

#define SND_MEMORY 0x0004

int PlaySound(const char *sound, void *hmod, int flags)
{
    const unsigned char *head = (const unsigned char *)sound;
    unsigned long size;

    (void)hmod;
    if (sound == NULL || !(flags & SND_MEMORY))
        return 0;
    if (memcmp(head, "RIFF", 4) != 0 || memcmp(head + 8, "WAVE", 4) != 0)
        return 0;
    size = head[4] | head[5] << 8 | (unsigned long)head[6] << 16 | (unsigned long)head[7] << 24;
    printf("PlaySound %lu-byte WAVE from memory\n", size + 8);
    fflush(stdout);
    return 1;
}
