/* Stand-in for the author's native Vorbis wrappers (libvorbenc, libvorbdec), which cannot be had
 * here. The one encoder setup that both libraries use: the decoder rebuilds the stream's header
 * packets from it, since no headers travel with the pages. It holds the bitrate (min = nominal =
 * max): the mux fills pages by bytes, so the audio keeps time only at that bitrate. */
#include <stdlib.h>
#include <string.h>
#include <pthread.h>
#include <vorbis/vorbisenc.h>

/* The callers' threads may close the library while another thread is inside it: every entry
 * point holds this lock. */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
#define LOCKED(body) do { pthread_mutex_lock(&lock); body; pthread_mutex_unlock(&lock); } while (0)

static int vorb_setup(vorbis_info *vi, int stereo, int rate, int nominal_bitrate)
{
    vorbis_info_init(vi);
    return vorbis_encode_init(vi, stereo ? 2 : 1, rate, nominal_bitrate, nominal_bitrate, nominal_bitrate);
}

/* A growing byte queue: append at the end, take from the front. */
typedef struct { unsigned char *data; long len, cap; } byte_queue;

static void queue_append(byte_queue *q, const void *src, long n)
{
    if (q->len + n > q->cap) {
        q->cap = (q->len + n) * 2 + 4096;
        q->data = realloc(q->data, q->cap);
    }
    memcpy(q->data + q->len, src, n);
    q->len += n;
}

static void queue_take(byte_queue *q, void *dst, long n)
{
    if (n > q->len) n = q->len;
    if (dst) memcpy(dst, q->data, n);
    memmove(q->data, q->data + n, q->len - n);
    q->len -= n;
}

static void queue_free(byte_queue *q)
{
    free(q->data);
    memset(q, 0, sizeof *q);
}
