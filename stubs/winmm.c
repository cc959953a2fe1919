/* Stand-in for winmm.dll's MIDI output to the Launchpad, which these machines lack.
 * NAudio's MidiOut calls these functions; each message that reaches the "device" is
 * written as one line of hex bytes (e.g. "90 51 05") to the file named by MIDI_OUT_LOG
 * when the device is opened, else to standard output.
 * Build: gcc -shared -fPIC -o stubs/libwinmm.so stubs/winmm.c */
#include <stdio.h>
#include <stdlib.h>

typedef struct {
    unsigned char *lpData;
    int dwBufferLength;
} MIDIHDR; /* only the fields read here; the rest of the header is left alone */

int midiOutOpen(FILE **handle, void *deviceId, void *callback, void *instance, int flags)
{
    const char *path = getenv("MIDI_OUT_LOG");
    *handle = path ? fopen(path, "a") : stdout;
    return *handle ? 0 : 1;
}

int midiOutShortMsg(FILE *handle, int message)
{
    fprintf(handle, "%02X %02X %02X\n", message & 0xFF, (message >> 8) & 0xFF, (message >> 16) & 0xFF);
    fflush(handle);
    return 0;
}

int midiOutPrepareHeader(FILE *handle, MIDIHDR *header, int size) { return 0; }

int midiOutUnprepareHeader(FILE *handle, MIDIHDR *header, int size) { return 0; }

int midiOutLongMsg(FILE *handle, MIDIHDR *header, int size)
{
    for (int i = 0; i < header->dwBufferLength; i++)
        fprintf(handle, i ? " %02X" : "%02X", header->lpData[i]);
    fputc('\n', handle);
    fflush(handle);
    return 0;
}

int midiOutClose(FILE *handle)
{
    if (handle != stdout)
        fclose(handle);
    return 0;
}
