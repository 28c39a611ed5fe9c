/* winmm.c - a stand-in, on Linux, for the Windows sound device's MCI command interface
 * (winmm.dll's mciSendString and mciGetErrorString), written from the calls MMedia.vb makes.
 * It plays nothing. It keeps each opened alias with its file, the clip's length read from the
 * file itself (WAV header; MP3 first frame bitrate and file size) and its play state, answers
 * "Status ... length/mode", and writes one line per Play to standard error, so a run shows
 * what would be heard.
 * Build: gcc -shared -fPIC -O2 -o libwinmm.so stubs/winmm.c   (mapped by a dllmap in app.config) */
#include <ctype.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

enum { E_OK, E_COMMAND, E_ALIAS, E_FILE, E_FORMAT, E_PARAM, E_INUSE, E_BUFFER, E_COUNT };
static const char *messages[E_COUNT] = {
	"The command completed.", "The command is not recognised.",
	"No device is open with this alias.", "The file cannot be opened.",
	"The file's sound format is not recognised.", "A parameter of the command is missing or not understood.",
	"The alias is already in use.", "The return buffer is too small for the answer."
};

enum { STOPPED, PLAYING, PAUSED };
typedef struct Dev {
	struct Dev *next;
	char *alias, *file;
	long length;      /* ms */
	long pos;         /* ms, while not playing */
	double start;     /* monotonic ms at which position 0 would have been, while playing */
	int state, repeat;
} Dev;
static Dev *devs;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static double now_ms(void) {
	struct timespec t;
	clock_gettime(CLOCK_MONOTONIC, &t);
	return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

static unsigned long le32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (unsigned long)p[3] << 24; }

/* WAV: walk the RIFF chunks for the byte rate ("fmt ") and the sound data size ("data"). */
static long wav_length(FILE *f) {
	unsigned char h[12], c[8], fmt[16];
	unsigned long rate = 0;
	if (fread(h, 1, 12, f) != 12 || memcmp(h, "RIFF", 4) || memcmp(h + 8, "WAVE", 4)) return -1;
	while (fread(c, 1, 8, f) == 8) {
		unsigned long size = le32(c + 4);
		if (!memcmp(c, "fmt ", 4)) {
			if (size < 16 || fread(fmt, 1, 16, f) != 16) return -1;
			rate = le32(fmt + 8);
			size -= 16;
		} else if (!memcmp(c, "data", 4))
			return rate ? (long)(size * 1000.0 / rate) : -1;
		if (fseek(f, size + (size & 1), SEEK_CUR)) return -1;
	}
	return -1;
}

/* MP3: skip an ID3v2 tag, find the first frame header, and take its bitrate (kbit/s,
 * i.e. bits per ms) over the rest of the file. */
static long mp3_length(FILE *f) {
	static const short kbps[5][16] = {
		{0, 32, 64, 96, 128, 160, 192, 224, 256, 288, 320, 352, 384, 416, 448}, /* MPEG-1 layer I */
		{0, 32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384},    /* MPEG-1 layer II */
		{0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320},     /* MPEG-1 layer III */
		{0, 32, 48, 56, 64, 80, 96, 112, 128, 144, 160, 176, 192, 224, 256},    /* MPEG-2/2.5 layer I */
		{0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160}};       /* MPEG-2/2.5 layer II, III */
	unsigned char h[10];
	long start = 0, end;
	int a = -1, b;
	if (fread(h, 1, 10, f) == 10 && !memcmp(h, "ID3", 3))
		start = 10 + ((h[6] & 127L) << 21 | (h[7] & 127L) << 14 | (h[8] & 127) << 7 | (h[9] & 127));
	if (fseek(f, start, SEEK_SET)) return -1;
	for (; (b = fgetc(f)) != EOF; a = b, start++) {
		int ver, layer, idx, row;
		if (a != 0xFF || (b & 0xE0) != 0xE0) continue;
		if (fread(h, 1, 1, f) != 1) return -1;
		ver = b >> 3 & 3, layer = b >> 1 & 3, idx = h[0] >> 4;
		if (ver == 1 || layer == 0 || idx == 0 || idx == 15 || (h[0] >> 2 & 3) == 3) {
			fseek(f, -1, SEEK_CUR);
			continue;
		}
		row = ver == 3 ? 3 - layer : (layer == 3 ? 3 : 4);
		fseek(f, 0, SEEK_END);
		end = ftell(f);
		fseek(f, -128, SEEK_END);
		if (fread(h, 1, 3, f) == 3 && !memcmp(h, "TAG", 3)) end -= 128; /* ID3v1 tag at the end */
		return (long)((end - (start - 1)) * 8.0 / kbps[row][idx]);
	}
	return -1;
}

static Dev *find(const char *alias) {
	Dev *d;
	for (d = devs; d; d = d->next)
		if (!strcasecmp(d->alias, alias)) return d;
	return NULL;
}

/* Brings a finished, not repeating, play to its end. */
static void settle(Dev *d) {
	if (d->state == PLAYING && !d->repeat && now_ms() - d->start >= d->length) d->state = STOPPED, d->pos = d->length;
}

static long position(Dev *d) {
	long p = (long)(now_ms() - d->start);
	return d->length > 0 ? p % d->length : 0;
}

static int reply(char *ret, unsigned len, const char *text) {
	if (!ret || strlen(text) >= len) return E_BUFFER;
	strcpy(ret, text);
	return E_OK;
}

static int do_open(char **w, int n) {
	const char *alias = w[1];
	char *path;
	FILE *f;
	long len;
	int i;
	Dev *d;
	for (i = 2; i < n; i++)
		if (!strcasecmp(w[i], "alias") && i + 1 < n) alias = w[++i];
		else if (!strcasecmp(w[i], "type") && i + 1 < n) i++;
		else if (strcasecmp(w[i], "wait")) return E_PARAM;
	if (find(alias)) return E_INUSE;
	path = strdup(w[1]);
	for (i = 0; path[i]; i++)
		if (path[i] == '\\') path[i] = '/';
	if (!(f = fopen(path, "rb"))) return free(path), E_FILE;
	if ((len = wav_length(f)) < 0) {
		rewind(f);
		len = mp3_length(f);
	}
	fclose(f);
	if (len < 0) return free(path), E_FORMAT;
	d = calloc(1, sizeof *d);
	d->alias = strdup(alias), d->file = path, d->length = len, d->next = devs;
	devs = d;
	return E_OK;
}

static int command(char **w, int n, char *ret, unsigned len) {
	Dev *d, **pp;
	int i, repeat = 0;
	if (n == 0) return E_COMMAND;
	if (!strcasecmp(w[0], "open")) return n < 2 ? E_PARAM : do_open(w, n);
	if (strcasecmp(w[0], "close") && strcasecmp(w[0], "play") && strcasecmp(w[0], "stop") && strcasecmp(w[0], "pause")
	    && strcasecmp(w[0], "seek") && strcasecmp(w[0], "set") && strcasecmp(w[0], "status")) return E_COMMAND;
	if (n < 2 || !(d = find(w[1]))) return E_ALIAS;
	settle(d);
	if (!strcasecmp(w[0], "close")) {
		for (pp = &devs; *pp != d; pp = &(*pp)->next) {}
		*pp = d->next;
		free(d->alias), free(d->file), free(d);
	} else if (!strcasecmp(w[0], "play")) {
		for (i = 2; i < n; i++)
			if (!strcasecmp(w[i], "repeat")) repeat = 1;
			else if (strcasecmp(w[i], "wait")) return E_PARAM;
		if (d->state != PLAYING) d->start = now_ms() - d->pos;
		d->state = PLAYING, d->repeat = repeat;
		fprintf(stderr, "winmm: play %s%s\n", d->file, repeat ? " (repeat)" : "");
	} else if (!strcasecmp(w[0], "stop") || !strcasecmp(w[0], "pause")) {
		if (d->state == PLAYING) d->pos = position(d);
		d->state = tolower(w[0][0]) == 'p' && d->state != STOPPED ? PAUSED : STOPPED;
	} else if (!strcasecmp(w[0], "seek")) {
		if (n != 4 || strcasecmp(w[2], "to")) return E_PARAM;
		d->pos = strtol(w[3], NULL, 10);
		if (d->pos < 0 || d->pos > d->length) d->pos = d->pos < 0 ? 0 : d->length;
		d->state = STOPPED;
	} else if (!strcasecmp(w[0], "set")) {
		if (n != 5 || strcasecmp(w[2], "time") || strcasecmp(w[3], "format") || strcasecmp(w[4], "milliseconds")) return E_PARAM;
	} else {
		char text[32];
		if (n != 3) return E_PARAM;
		if (!strcasecmp(w[2], "length")) snprintf(text, sizeof text, "%ld", d->length);
		else if (!strcasecmp(w[2], "mode")) strcpy(text, d->state == PLAYING ? "playing" : d->state == PAUSED ? "paused" : "stopped");
		else return E_PARAM;
		return reply(ret, len, text);
	}
	return E_OK;
}

/* Splits the command into words on blanks; a word in double quotes may hold blanks. */
int mciSendString(const char *cmd, char *ret, unsigned len, void *hwnd) {
	char *buf, *w[16], *p;
	int n = 0, rc;
	(void)hwnd;
	if (!cmd) return E_COMMAND;
	p = buf = strdup(cmd);
	while (n < 16) {
		while (isspace((unsigned char)*p)) p++;
		if (!*p) break;
		if (*p == '"') {
			w[n++] = ++p;
			while (*p && *p != '"') p++;
		} else {
			w[n++] = p;
			while (*p && !isspace((unsigned char)*p)) p++;
		}
		if (*p) *p++ = 0;
	}
	pthread_mutex_lock(&lock);
	rc = n == 16 ? E_PARAM : command(w, n, ret, len);
	pthread_mutex_unlock(&lock);
	free(buf);
	return rc;
}

int mciGetErrorString(int code, char *buf, unsigned len) {
	const char *m = code > 0 && code < E_COUNT ? messages[code] : "Unknown error code.";
	if (!buf || len == 0) return 0;
	snprintf(buf, len, "%s", m);
	return code > 0 && code < E_COUNT;
}
