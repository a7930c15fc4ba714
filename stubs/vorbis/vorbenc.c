/* Stand-in for libvorbenc, the author's native Vorbis encoder wrapper: one global encoder that
 * takes 16-bit little-endian interleaved PCM and hands out raw Vorbis audio packets. It hands on
 * to Debian's libvorbisenc. */
#include "vorbsetup.h"

static vorbis_info vi;
static vorbis_dsp_state vd;
static vorbis_block vb;
static int is_open, channels;
static byte_queue pcm_left;     /* bytes short of a whole frame */
static byte_queue packets;      /* each packet: a long length, then its bytes */

static void drain(void)
{
    ogg_packet op;
    while (vorbis_analysis_blockout(&vd, &vb) == 1) {
        vorbis_analysis(&vb, NULL);
        vorbis_bitrate_addblock(&vb);
        while (vorbis_bitrate_flushpacket(&vd, &op)) {
            long n = op.bytes;
            queue_append(&packets, &n, sizeof n);
            queue_append(&packets, op.packet, n);
        }
    }
}

static void vorbenc_Close_(void)
{
    if (is_open) {
        vorbis_block_clear(&vb);
        vorbis_dsp_clear(&vd);
        vorbis_info_clear(&vi);
        is_open = 0;
    }
    queue_free(&pcm_left);
    queue_free(&packets);
}

static int vorbenc_Open_(int stereo, int rate, int nominal_bitrate)
{
    int ret;
    vorbenc_Close_();
    ret = vorb_setup(&vi, stereo, rate, nominal_bitrate);
    if (ret != 0) {
        vorbis_info_clear(&vi);
        return ret;
    }
    channels = stereo ? 2 : 1;
    vorbis_analysis_init(&vd, &vi);
    vorbis_block_init(&vd, &vb);
    is_open = 1;
    return 0;
}

static void vorbenc_Input_(const unsigned char *bytes, int n)
{
    long frame = 2 * channels, frames, i;
    int c;
    float **buffer;
    if (!is_open || n <= 0) return;
    queue_append(&pcm_left, bytes, n);
    frames = pcm_left.len / frame;
    if (frames == 0) return;
    buffer = vorbis_analysis_buffer(&vd, (int)frames);
    for (i = 0; i < frames; i++)
        for (c = 0; c < channels; c++) {
            const unsigned char *s = pcm_left.data + i * frame + 2 * c;
            buffer[c][i] = (short)(s[0] | (s[1] << 8)) / 32768.f;
        }
    queue_take(&pcm_left, NULL, frames * frame);
    vorbis_analysis_wrote(&vd, (int)frames);
    drain();
}

static int vorbenc_Get_packet_length_(void)
{
    long n;
    if (packets.len < (long)sizeof n) return 0;
    memcpy(&n, packets.data, sizeof n);
    return (int)n;
}

static void vorbenc_Get_packet_data_(unsigned char *dst)
{
    long n = vorbenc_Get_packet_length_();
    if (n == 0) return;
    queue_take(&packets, NULL, sizeof n);
    queue_take(&packets, dst, n);
}

/* The entry points, each under the lock. */

void vorbenc_Close(void)
{
    LOCKED(vorbenc_Close_());
}

int vorbenc_Open(int stereo, int rate, int nominal_bitrate)
{
    int r;
    LOCKED(r = vorbenc_Open_(stereo, rate, nominal_bitrate));
    return r;
}

void vorbenc_Input(const unsigned char *bytes, int n)
{
    LOCKED(vorbenc_Input_(bytes, n));
}

int vorbenc_Get_packet_length(void)
{
    int r;
    LOCKED(r = vorbenc_Get_packet_length_());
    return r;
}

void vorbenc_Get_packet_data(unsigned char *dst)
{
    LOCKED(vorbenc_Get_packet_data_(dst));
}
