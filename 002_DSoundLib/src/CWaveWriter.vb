Imports System.IO

''' <summary>
''' Writes PCM samples to a WAV file with the 44-byte header that CWaveReader reads: RIFF tag and
''' length, WAVE, a 16-byte fmt chunk, then the data chunk. The two lengths are written as zero
''' and completed on Close.
''' </summary>
Friend Class CWaveWriter

    Private fs_obj As IO.FileStream
    Private w_obj As IO.BinaryWriter

    Private _dataSize As UInt32

    ''' <summary>
    ''' Throws when the file cannot be created, or when it exists and overwrite_bool is False.
    ''' </summary>
    Public Sub New(ByVal path_str As String, _
                   ByVal channels_int As Integer, _
                   ByVal sample_rate_int As Integer, _
                   ByVal bits_per_sample_int As Integer, _
                   ByVal overwrite_bool As Boolean)

        Dim block_align_int As Integer = channels_int * bits_per_sample_int \ 8

        Me.fs_obj = New FileStream(path_str, IIf(overwrite_bool, FileMode.Create, FileMode.CreateNew), FileAccess.Write)
        Me.w_obj = New BinaryWriter(Me.fs_obj)
        Me._dataSize = 0

        Me.w_obj.Write("RIFF".ToCharArray)
        Me.w_obj.Write(CUInt(0))
        Me.w_obj.Write("WAVE".ToCharArray)
        Me.w_obj.Write("fmt ".ToCharArray)
        Me.w_obj.Write(CUInt(16))
        Me.w_obj.Write(CUShort(1))
        Me.w_obj.Write(CUShort(channels_int))
        Me.w_obj.Write(CUInt(sample_rate_int))
        Me.w_obj.Write(CUInt(sample_rate_int * block_align_int))
        Me.w_obj.Write(CUShort(block_align_int))
        Me.w_obj.Write(CUShort(bits_per_sample_int))
        Me.w_obj.Write("data".ToCharArray)
        Me.w_obj.Write(CUInt(0))
    End Sub

    ''' <summary>
    ''' Appends the first count_int bytes of data_byt; False when the write fails.
    ''' </summary>
    Public Function Write(ByVal count_int As Integer, ByRef data_byt() As Byte) As Boolean
        Try
            Me.w_obj.Write(data_byt, 0, count_int)
            Me._dataSize += CUInt(count_int)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Completes the RIFF and data lengths, then closes the file.
    ''' </summary>
    Public Sub Close()
        Me.w_obj.Seek(4, SeekOrigin.Begin)
        Me.w_obj.Write(CUInt(36 + Me._dataSize))
        Me.w_obj.Seek(40, SeekOrigin.Begin)
        Me.w_obj.Write(Me._dataSize)
        Me.w_obj.Close()
        Me.fs_obj.Close()
    End Sub

End Class
