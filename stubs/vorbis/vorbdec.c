/* Stand-in for libvorbdec, the author's native Vorbis decoder wrapper: one global decoder that
 * takes raw Vorbis audio packets and gives 16-bit little-endian interleaved PCM. The header
 * packets are rebuilt from the same setup as the encoder's. It hands on to Debian's libvorbis. */
#include "vorbsetup.h"

static vorbis_info vi;
static vorbis_comment vc;
static vorbis_dsp_state vd;
static vorbis_block vb;
static int is_open;
static long packetno;
static byte_queue pcm;

static void vorbdec_Close_(void)
{
    if (is_open) {
        vorbis_block_clear(&vb);
        vorbis_dsp_clear(&vd);
        vorbis_comment_clear(&vc);
        vorbis_info_clear(&vi);
        is_open = 0;
    }
    queue_free(&pcm);
}

static int vorbdec_Open_(int stereo, int rate, int nominal_bitrate)
{
    vorbis_info enc_vi;
    vorbis_dsp_state enc_vd;
    vorbis_comment enc_vc;
    ogg_packet header[3];
    int i, ret;

    vorbdec_Close_();
    ret = vorb_setup(&enc_vi, stereo, rate, nominal_bitrate);
    if (ret != 0) {
        vorbis_info_clear(&enc_vi);
        return ret;
    }
    vorbis_analysis_init(&enc_vd, &enc_vi);
    vorbis_comment_init(&enc_vc);
    vorbis_analysis_headerout(&enc_vd, &enc_vc, &header[0], &header[1], &header[2]);

    vorbis_info_init(&vi);
    vorbis_comment_init(&vc);
    for (i = 0; i < 3 && ret == 0; i++)
        ret = vorbis_synthesis_headerin(&vi, &vc, &header[i]);

    vorbis_comment_clear(&enc_vc);
    vorbis_dsp_clear(&enc_vd);
    vorbis_info_clear(&enc_vi);
    if (ret != 0) {
        vorbis_comment_clear(&vc);
        vorbis_info_clear(&vi);
        return ret;
    }
    vorbis_synthesis_init(&vd, &vi);
    vorbis_block_init(&vd, &vb);
    packetno = 3;
    is_open = 1;
    return 0;
}

static int vorbdec_Input_(unsigned char *data, int n)
{
    ogg_packet op;
    float **out;
    int frames, i, c, ret;

    if (!is_open) return -1;
    memset(&op, 0, sizeof op);
    op.packet = data;
    op.bytes = n;
    op.granulepos = -1;
    op.packetno = packetno++;
    ret = vorbis_synthesis(&vb, &op);
    if (ret != 0) return ret;
    vorbis_synthesis_blockin(&vd, &vb);
    while ((frames = vorbis_synthesis_pcmout(&vd, &out)) > 0) {
        for (i = 0; i < frames; i++)
            for (c = 0; c < vi.channels; c++) {
                int v = (int)(out[c][i] * 32767.f);
                unsigned char s[2];
                if (v > 32767) v = 32767;
                if (v < -32768) v = -32768;
                s[0] = v & 0xff;
                s[1] = (v >> 8) & 0xff;
                queue_append(&pcm, s, 2);
            }
        vorbis_synthesis_read(&vd, frames);
    }
    return 0;
}

static int vorbdec_Get_pcm_length_(void)
{
    return (int)pcm.len;
}

static void vorbdec_Get_pcm_data_(unsigned char *dst, int n)
{
    queue_take(&pcm, dst, n);
}

/* The entry points, each under the lock. */

void vorbdec_Close(void)
{
    LOCKED(vorbdec_Close_());
}

int vorbdec_Open(int stereo, int rate, int nominal_bitrate)
{
    int r;
    LOCKED(r = vorbdec_Open_(stereo, rate, nominal_bitrate));
    return r;
}

int vorbdec_Input(unsigned char *data, int n)
{
    int r;
    LOCKED(r = vorbdec_Input_(data, n));
    return r;
}

int vorbdec_Get_pcm_length(void)
{
    int r;
    LOCKED(r = vorbdec_Get_pcm_length_());
    return r;
}

void vorbdec_Get_pcm_data(unsigned char *dst, int n)
{
    LOCKED(vorbdec_Get_pcm_data_(dst, n));
}
