/* soundrecorder.c - a stand-in, on Linux, for Windows' Sound Recorder (SoundRecorder.exe), which the
 * drawing program's Record button starts as "SoundRecorder.exe /file <path>". There is no microphone
 * here: it writes a valid WAV file of one second of silence (8 kHz, 8-bit, mono) to <path>, with the
 * path's backslashes turned to slashes, writes "soundrecorder: wrote <file>" to standard error and
 * exits 0.
 * Build: gcc -O2 -o soundrecorder stubs/soundrecorder.c   (start.sh and test.sh copy it to
 * /Windows/System32/SoundRecorder.exe, where Mono looks for the program's fixed C:\Windows path) */
#include <stdio.h>
#include <string.h>

enum { RATE = 8000, SECONDS = 1 };

static void put32(unsigned char *p, unsigned v)
{
	p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24;
}

int main(int argc, char **argv)
{
	char path[4096] = "";
	unsigned char header[44] = "RIFF----WAVEfmt ";
	unsigned char silence[RATE * SECONDS];
	FILE *f;
	int i;

	for (i = 1; i + 1 < argc; i++)
		if (strcmp(argv[i], "/file") == 0)
			snprintf(path, sizeof path, "%s", argv[i + 1]);
	if (!path[0]) {
		fprintf(stderr, "soundrecorder: usage: SoundRecorder.exe /file <path>\n");
		return 1;
	}
	for (i = 0; path[i]; i++)
		if (path[i] == '\\')
			path[i] = '/';

	put32(header + 4, 36 + sizeof silence);
	put32(header + 16, 16);                 /* fmt chunk size */
	put32(header + 20, 1 | 1 << 16);        /* PCM, one channel */
	put32(header + 24, RATE);               /* samples per second */
	put32(header + 28, RATE);               /* bytes per second */
	put32(header + 32, 1 | 8 << 16);        /* block align 1, 8 bits a sample */
	memcpy(header + 36, "data", 4);
	put32(header + 40, sizeof silence);
	memset(silence, 128, sizeof silence);   /* 8-bit silence is the mid value */

	f = fopen(path, "wb");
	if (!f || fwrite(header, 1, sizeof header, f) != sizeof header
	    || fwrite(silence, 1, sizeof silence, f) != sizeof silence || fclose(f) != 0) {
		perror(path);
		return 1;
	}
	fprintf(stderr, "soundrecorder: wrote %s\n", path);
	return 0;
}
