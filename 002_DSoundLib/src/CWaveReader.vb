' Opens a PCM wave file, checks its RIFF header and then hands out sample bytes from the data
' chunk in pieces. Files that CCompressedReader reports as supported are first decoded to a
' temporary file, whose path is kept so that Close deletes it. The constructor reads the header at
' once, which leaves the stream at the first sample byte. Read then counts _pos against the
' declared data size and sets EOF at the end.
Imports System.IO

Friend Class CWaveReader

    Private fs_obj As IO.FileStream
    Private r_obj As IO.BinaryReader

    Private _riff As String
    Private _length As UInt32
    Private _wave As String
    Private _format As String
    Private _size As UInt32
    Private _audioFormat As UInt16
    Private _numChannels As UInt16
    Private _sampleRate As UInt32
    Private _byteRate As UInt32
    Private _blockAlign As UInt16
    Private _bitsPerSample As UInt16

    Private _data As String
    Private _dataSize As UInt32

    Private _eof As Boolean
    ''' <summary>
    ''' Bytes of the data chunk returned so far, checked against _dataSize.
    ''' </summary>
    Private _pos As Integer

    Private mTmpFile_bool As Boolean
    Private mTmpPath_str As String

    Public Sub New(ByVal path_str As String)

        ' A missing file throws before anything is opened, so there is nothing to close.
        If IO.File.Exists(path_str) Then
            mTmpPath_str = Nothing
            mTmpFile_bool = False

            ' if this is a compressed file, decompress it to a temp file
            If CCompressedReader.Supported(path_str) Then
                Dim cr_obj As New CCompressedReader

                ' Decode returns the path of the decoded file, and that file is read from here on
                ' in place of the original.
                path_str = cr_obj.Decode(path_str, "")
                If cr_obj.ErrorCode = 0 Then
                    mTmpPath_str = path_str
                    mTmpFile_bool = True
                Else
                    Throw New Exception(cr_obj.ErrorStr)
                End If

                cr_obj = Nothing
            End If

            ' Opened read-only; the reader and stream stay open until Close.
            Me.fs_obj = New FileStream(path_str, FileMode.Open, FileAccess.Read)
            Me.r_obj = New BinaryReader(Me.fs_obj)
            Me.ReadWaveHeader()
        Else
            Throw New Exception("File " & path_str & " not found")
        End If
    End Sub

    Public ReadOnly Property NumChannels() As UInt16
        Get
            Return Me._numChannels
        End Get
    End Property

    Public ReadOnly Property SampleRate() As UInt32
        Get
            Return Me._sampleRate
        End Get
    End Property

    Public ReadOnly Property Riff() As String
        Get
            Return Me._riff
        End Get
    End Property

    Public ReadOnly Property Length() As UInt32
        Get
            Return Me._length
        End Get
    End Property

    Public ReadOnly Property Wave() As String
        Get
            Return Me._wave
        End Get
    End Property

    Public ReadOnly Property Format() As String
        Get
            Return Me._format
        End Get
    End Property

    Public ReadOnly Property Size() As UInt32
        Get
            Return Me._size
        End Get
    End Property

    Public ReadOnly Property AudioFormat() As UInt16
        Get
            Return Me._audioFormat
        End Get
    End Property

    Public ReadOnly Property ByteRate() As UInt32
        Get
            Return Me._byteRate
        End Get
    End Property

    Public ReadOnly Property BlockAlign() As UInt16
        Get
            Return Me._blockAlign
        End Get
    End Property

    Public ReadOnly Property BitsPerSample() As UInt16
        Get
            Return Me._bitsPerSample
        End Get
    End Property

    Public ReadOnly Property Data() As String
        Get
            Return Me._data
        End Get
    End Property

    Public ReadOnly Property DataSize() As UInt32
        Get
            Return Me._dataSize
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return Me._eof
        End Get
    End Property

    Public Function Read(ByVal count_int As Integer, ByRef out_byt() As Byte) As Integer
        Dim iRet_cnt As Integer

        iRet_cnt = 0
        Try
            ' With _dataSize 1000 and _pos 900, a request for 4096 reads 100 bytes; every later
            ' call returns 0 and sets EOF. When nothing is read in this branch, out_byt keeps
            ' whatever the caller passed.
            If Me._pos < Me._dataSize Then
                ' No more than the data chunk holds, so a chunk after it is not read as samples.
                out_byt = r_obj.ReadBytes(CInt(Math.Min(count_int, Me._dataSize - Me._pos)))
                iRet_cnt = out_byt.Length
                Me._pos += iRet_cnt
                ' A file cut short of its declared size ends here.
                If iRet_cnt = 0 Then Me._eof = True
            Else
                Me._eof = True
            End If
        Catch ex As IO.EndOfStreamException
            Me._eof = True
        End Try

        Return iRet_cnt
    End Function

    Public Sub Close()
        Me.r_obj.Close()
        Me.fs_obj.Close()

        ' delete any temp files
        If mTmpFile_bool Then
            ' Deletes only a file this reader decoded itself; clearing the flag keeps a second
            ' Close from deleting again.
            IO.File.Delete(mTmpPath_str)
            mTmpFile_bool = False
        End If

    End Sub

    Private Sub ReadWaveHeader()
        Try
            ' Fields are read in the fixed order of the basic 44-byte header, with each
            ' four-character tag compared to its expected text.
            Me._riff = New String(Me.r_obj.ReadChars(4))
            If Me._riff <> "RIFF" Then Throw New Exception("No Tag RIFF")

            Me._length = Me.r_obj.ReadUInt32
            Me._wave = New String(Me.r_obj.ReadChars(4))
            If Me._wave <> "WAVE" Then Throw New Exception("No Tag WAVE")

            Me._format = New String(Me.r_obj.ReadChars(4))
            If Me._format <> "fmt " Then Throw New Exception("No Tag fmt")

            Me._size = Me.r_obj.ReadUInt32
            ' Only a 16-byte fmt chunk is accepted, so the data chunk header is expected to follow
            ' it directly.
            If Me._size <> 16 Then Throw New Exception("Size of fmt different of 16")

            Me._audioFormat = Me.r_obj.ReadUInt16
            ' Format code 1 is uncompressed PCM.
            If Me._audioFormat <> 1 Then Throw New Exception("AudioFormat of fmt different of 1")

            Me._numChannels = Me.r_obj.ReadUInt16
            Me._sampleRate = Me.r_obj.ReadUInt32
            Me._byteRate = Me.r_obj.ReadUInt32
            Me._blockAlign = Me.r_obj.ReadUInt16
            Me._bitsPerSample = Me.r_obj.ReadUInt16

            ' The next eight bytes are taken as the data chunk's tag and its size in bytes, and
            ' the stream is then at the first sample.
            Me._data = New String(Me.r_obj.ReadChars(4))
            Me._dataSize = Me.r_obj.ReadUInt32
            Me._eof = False
            Me._pos = 0
        Catch ex As Exception
            ' The caller gets no reader to close, so the file and any decoded copy are released here.
            Me.Close()
            Throw ex
        End Try
    End Sub

End Class
