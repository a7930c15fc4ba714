Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices


Imports System.Diagnostics


''' <summary>
''' Shared helpers for interleaved PCM buffers. Sample counts are totals across all channels, not
''' frames.
''' </summary>
Friend Class CResample
    Public Shared Trace_obj As New TraceSwitch("CResample", "CResample")

#Region "pcm converts"

    Public Shared Function ToStereo(ByVal src_pcm_sng() As Single, _
                                ByVal src_samples_int As Integer, _
                                ByVal trg_channels_int As Integer, _
                                ByRef out_trg_pcm_sng() As Single, _
                                ByRef out_trg_samples_int As Integer) As Boolean
        ' -----------------------------------------------------------------------
        ' Copies each source sample to every target channel
        ' -----------------------------------------------------------------------

        ToStereo = False
        Dim isValid As Boolean = False
        out_trg_samples_int = 0

        ' In this branch the source array reference is passed through with its own count.
        If src_samples_int > 0 And trg_channels_int > 1 Then
            isValid = True
        Else
            ' no channel conversion needed
            out_trg_pcm_sng = src_pcm_sng
            out_trg_samples_int = src_samples_int
            ToStereo = True
        End If

        If isValid Then
            ' Example: 3 samples to 2 channels give 6 values, a a b b c c.
            out_trg_samples_int = src_samples_int * trg_channels_int
            ReDim out_trg_pcm_sng(out_trg_samples_int - 1)

            Dim i As Integer
            Dim j As Integer
            Dim sample As Single
            Dim k As Integer = 0

            j = 0

            For i = 0 To src_samples_int - 1
                sample = src_pcm_sng(i)

                For j = 1 To trg_channels_int
                    out_trg_pcm_sng(k) = sample
                    k += 1
                Next
            Next

            ToStereo = True
        End If
    End Function

    Public Shared Function Resample(ByVal src_pcm_sng() As Single, _
                                ByVal src_samples_int As Integer, _
                                ByVal src_channels_int As Integer, _
                                ByVal src_rate_int As Integer, _
                                ByVal trg_rate_int As Integer, _
                                ByRef out_trg_pcm_sng() As Single, _
                                ByRef out_trg_samples_int As Integer) As Boolean
        ' -----------------------------------------------------------------------
        ' Resamples pcm between different rates
        ' -----------------------------------------------------------------------

        Resample = False
        Dim isValid As Boolean = False
        out_trg_samples_int = 0

        If src_samples_int > 0 Then
            ' When a rate is zero or negative, neither branch runs. The function returns False,
            ' the count stays 0, and the output array is left unchanged.
            If (src_rate_int > 0 And trg_rate_int > 0) Then

                If src_rate_int = trg_rate_int Then
                    ' no resampling needed
                    out_trg_pcm_sng = src_pcm_sng
                    out_trg_samples_int = src_samples_int
                    Resample = True

                Else
                    isValid = True
                End If
            End If
        Else
            ' src data is empty
            out_trg_pcm_sng = src_pcm_sng
            out_trg_samples_int = 0
            Resample = True
        End If

        If isValid Then
            Dim j As Integer
            Dim s As Integer
            Dim c As Integer
            Dim i As Integer
            Dim k As Integer

            Dim upSampling As Boolean
            upSampling = (src_rate_int < trg_rate_int)

            Dim resampleRate As Double
            ' that rate is inverted since will be the incremental value for resampling
            resampleRate = src_rate_int / trg_rate_int

            Dim origSamplesPerChannel As Integer
            Dim resSamplesPerChannel As Integer
            Dim samples As Integer

            ' Frames per channel, minus one resample step, minus one more, so that reading the
            ' next frame while interpolating stays inside the source. Example: 1000 samples, 2
            ' channels, 22050 to 44100 gives Int(500 - 0.5) - 1 = 498.
            origSamplesPerChannel = CType(Int(src_samples_int / src_channels_int - resampleRate), Integer) - 1
            ' Example: 498 frames times 44100/22050 gives 996. Going 44100 to 22050 with 1000
            ' samples and 2 channels gives 497 frames, then Int(497 * 0.5) = 248.
            resSamplesPerChannel = CType(Int(origSamplesPerChannel * (trg_rate_int / src_rate_int)), Integer)
            ' A source too short to interpolate gives no frames rather than a negative size.
            If resSamplesPerChannel < -1 Then resSamplesPerChannel = -1
            samples = resSamplesPerChannel * src_channels_int

            ' One extra frame is added because the loop below runs from 0 to resSamplesPerChannel
            ' inclusive. In the first example that is 996 * 2 + 2 = 1994 values, which is 997 per
            ' channel.
            out_trg_samples_int = samples + src_channels_int
            ReDim out_trg_pcm_sng(out_trg_samples_int - 1)

            For c = 1 To src_channels_int
                ' each channel starts at its own interleaved offset
                s = (c - 1)
                Dim max As Integer
                Dim mul As Double
                Dim last As Integer

                mul = 0

                j = 0
                For i = 0 To resSamplesPerChannel
                    j = CType(Int(mul), Integer)
                    ' Index of frame j for this channel in the interleaved source.
                    max = j * src_channels_int + (c - 1)

                    If upSampling Then
                        ' -- RATE UP ----

                        ' 'Add' NEXT TO CURRENT... WITH WEIGHT FRACTION ERROR...
                        Dim buf As Single
                        Dim buf_next As Single

                        ' Interpolate samples
                        ' buf & buf_next are the two data points to interpolate between.  We
                        ' linearly interpolate among these for our frequency shifted copy.
                        buf = src_pcm_sng(max)
                        buf_next = src_pcm_sng(max + src_channels_int)

                        Dim buf_sub As Double
                        Dim buf_sub_next As Double
                        buf_sub = buf_next - buf
                        buf_sub_next = buf

                        ' This is buf + (next - buf) * fraction. With mul = 1.5, the output lies
                        ' halfway between frames 1 and 2.
                        out_trg_pcm_sng(s) = CType((buf_sub * (mul - j) + buf_sub_next), Single)

                        ' advance the source position by the resample rate
                        mul += resampleRate

                    Else
                        ' -- RATE DOWN ----

                        ' increment for the next
                        mul += resampleRate

                        ' define the last source sample of the block
                        last = CType(Int(mul), Integer)

                        ' we use the average across the rate difference
                        Dim buf As Single = 0
                        ' The range is inclusive of last, so neighbouring blocks share one frame.
                        ' With a step of 2, the first output averages frames 0, 1 and 2, and the
                        ' next one averages frames 2, 3 and 4.
                        For k = j To last
                            buf = buf + src_pcm_sng(max)
                            max = max + src_channels_int
                        Next
                        out_trg_pcm_sng(s) = buf / (last - j + 1)
                    End If

                    ' Keeps the output interleaved: each channel writes every src_channels_int-th
                    ' slot, starting at c - 1.
                    s = s + src_channels_int
                Next

            Next

            Resample = True
        End If
    End Function

    Public Shared Function ToStereo(ByVal src_pcm_int() As Int16, _
                                ByVal src_samples_int As Integer, _
                                ByVal trg_channels_int As Integer, _
                                ByRef out_trg_pcm_int() As Int16, _
                                ByRef out_trg_samples_int As Integer) As Boolean
        ' -----------------------------------------------------------------------
        ' Copies each source sample to every target channel
        ' -----------------------------------------------------------------------

        ToStereo = False
        Dim isValid As Boolean = False
        out_trg_samples_int = 0

        ' In this branch the source array reference is passed through with its own count.
        If src_samples_int > 0 And trg_channels_int > 1 Then
            isValid = True
        Else
            ' no channel conversion needed
            out_trg_pcm_int = src_pcm_int
            out_trg_samples_int = src_samples_int
            ToStereo = True
        End If

        If isValid Then
            out_trg_samples_int = src_samples_int * trg_channels_int
            ReDim out_trg_pcm_int(out_trg_samples_int - 1)

            Dim i As Integer
            Dim j As Integer
            Dim sample As Int16
            Dim k As Integer = 0

            j = 0

            For i = 0 To src_samples_int - 1
                sample = src_pcm_int(i)

                For j = 1 To trg_channels_int
                    out_trg_pcm_int(k) = sample
                    k += 1
                Next
            Next

            ToStereo = True
        End If
    End Function


    ''' <summary>
    ''' Same algorithm as the Single overload, but on Int16 samples.
    ''' </summary>
    Public Shared Function Resample(ByVal src_pcm_int() As Int16, _
                                ByVal src_samples_int As Integer, _
                                ByVal src_channels_int As Integer, _
                                ByVal src_rate_int As Integer, _
                                ByVal trg_rate_int As Integer, _
                                ByRef out_trg_pcm_int() As Int16, _
                                ByRef out_trg_samples_int As Integer) As Boolean
        ' -----------------------------------------------------------------------
        ' Resamples pcm between different rates
        ' -----------------------------------------------------------------------

        Resample = False
        Dim isValid As Boolean = False
        out_trg_samples_int = 0

        If src_samples_int > 0 Then
            If src_rate_int > 0 And trg_rate_int > 0 Then

                If src_rate_int = trg_rate_int Then
                    ' no resampling needed
                    out_trg_pcm_int = src_pcm_int
                    out_trg_samples_int = src_samples_int
                    Resample = True
                Else
                    isValid = True
                End If
            End If
        Else
            ' src data is empty
            out_trg_pcm_int = src_pcm_int
            out_trg_samples_int = 0
            Resample = True
        End If

        If isValid Then
            Dim j As Integer
            Dim s As Integer
            Dim c As Integer
            Dim i As Integer
            Dim k As Integer

            Dim upSampling As Boolean
            upSampling = (src_rate_int < trg_rate_int)

            Dim resampleRate As Double
            ' that rate is inverted since will be the incremental value for resampling
            resampleRate = src_rate_int / trg_rate_int

            Dim origSamplesPerChannel As Integer
            Dim resSamplesPerChannel As Integer
            Dim samples As Integer

            origSamplesPerChannel = CType(Int(src_samples_int / src_channels_int - resampleRate), Integer) - 1
            resSamplesPerChannel = CType(Int(origSamplesPerChannel * (trg_rate_int / src_rate_int)), Integer)
            ' A source too short to interpolate gives no frames rather than a negative size.
            If resSamplesPerChannel < -1 Then resSamplesPerChannel = -1
            samples = resSamplesPerChannel * src_channels_int

            out_trg_samples_int = samples + src_channels_int
            ReDim out_trg_pcm_int(out_trg_samples_int - 1)

            For c = 1 To src_channels_int
                ' each channel starts at its own interleaved offset
                s = (c - 1)
                Dim max As Integer
                Dim mul As Double
                Dim last As Integer

                mul = 0

                j = 0
                For i = 0 To resSamplesPerChannel
                    j = CType(Int(mul), Integer)
                    max = j * src_channels_int + (c - 1)

                    If upSampling Then
                        ' -- RATE UP ----

                        ' 'Add' NEXT TO CURRENT... WITH WEIGHT FRACTION ERROR...
                        Dim buf As Int16
                        Dim buf_next As Int16

                        ' Interpolate samples
                        ' buf & buf_next are the two data points to interpolate between.  We
                        ' linearly interpolate among these for our frequency shifted copy.
                        buf = src_pcm_int(max)
                        buf_next = src_pcm_int(max + src_channels_int)

                        Dim buf_sub As Double
                        Dim buf_sub_next As Double
                        buf_sub = CInt(buf_next) - buf
                        buf_sub_next = buf

                        ' Converting Double to Int16 rounds to the nearest value instead of
                        ' truncating.
                        out_trg_pcm_int(s) = CType((buf_sub * (mul - j) + buf_sub_next), Int16)

                        ' advance the source position by the resample rate
                        mul += resampleRate

                    Else
                        ' -- RATE DOWN ----

                        ' increment for the next
                        mul += resampleRate

                        ' define the last source sample of the block
                        last = CType(Int(mul), Integer)

                        ' we use the average across the rate difference
                        Dim buf As Integer = 0
                        For k = j To last
                            buf = buf + src_pcm_int(max)
                            max = max + src_channels_int
                        Next
                        ' Integer divided by Integer yields a Double in VB, so the average is
                        ' rounded only when it is stored as Int16.
                        out_trg_pcm_int(s) = CType(buf / (last - j + 1), Int16)
                    End If

                    s = s + src_channels_int
                Next

            Next

            Resample = True
        End If
    End Function

    Public Shared Function SerializeShortArray(ByVal array_int() As Int16) As Byte()
        Dim byteCount As Integer
        Dim p As IntPtr

        ' allocate memory space
        byteCount = (array_int.Length * 2)
        SerializeShortArray = New Byte(byteCount - 1) {}
        p = Marshal.AllocHGlobal(byteCount)

        ' The values pass through an unmanaged buffer, so each sample's bytes end up in the
        ' machine's native byte order.
        Marshal.Copy(array_int, 0, p, array_int.Length)
        Marshal.Copy(p, SerializeShortArray, 0, byteCount)

        Marshal.FreeHGlobal(p)
    End Function

    Public Shared Function DeserializeShortArray(ByVal array_byt() As Byte) As Int16()
        Dim byteCount As Integer
        Dim p As IntPtr

        byteCount = array_byt.Length
        ' Each pair of bytes becomes one Int16 in native byte order. For example, 6 bytes give 3
        ' values, and an odd last byte is left out.
        DeserializeShortArray = New Int16(byteCount \ 2 - 1) {}

        p = Marshal.AllocHGlobal(byteCount)

        Marshal.Copy(array_byt, 0, p, byteCount)
        Marshal.Copy(p, DeserializeShortArray, 0, DeserializeShortArray.Length)

        Marshal.FreeHGlobal(p)
    End Function
#End Region
End Class
