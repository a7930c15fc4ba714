' Feeds the CInputSource pipeline with PCM audio read from the files of one folder, played one
' after another in a loop. SetSourceFolder collects the supported files and swaps in the new list
' under a lock, so it can be called while another thread is reading. GetMoreData keeps its
' position in Static locals and opens the next file through CommonServer.Audio_obj. It reads up to
' two seconds of frames per call, and at end of file it closes the stream so the following call
' moves on to the next file. Errors are reported through the base class ErrorCode and ErrorStr.
Imports System.IO

Friend Class CInputFile
  Inherits CInputSource

  ''' <summary>
  ''' Lower-case extensions without the dot; IsSupported and the folder search pattern are both
  ''' built from this list.
  ''' </summary>
  Public SUPPORTED_FORMATS() As String = New String() {"mp3", "ogg", "wav"}
  Private Const ALL_AUDIO_UNREADABLE As Integer = -101

  Private mSourceFolder_str As String = ""
  Private mSourceFiles_obj As Collection = Nothing
  ''' <summary>
  ''' Guards mSourceFolder_str and mSourceFiles_obj so a folder change never lands halfway through
  ''' GetMoreData's pick of the next file.
  ''' </summary>
  Private mSrcFilesLocked_obj As Object = New Object() ' Multi-thread

  ''' <summary>
  ''' Audio stream handle from CommonServer.Audio_obj; 0 means no file is open.
  ''' </summary>
  Private mSrcStream_int As Integer = 0

  Public ReadOnly Property SourceFolder() As String
    Get
      SourceFolder = Me.mSourceFolder_str
    End Get
  End Property

  Public ReadOnly Property SourceFilesCount() As Integer
    Get
      ' Needs a successful SetSourceFolder first, since the list starts as Nothing.
      SourceFilesCount = Me.mSourceFiles_obj.Count
    End Get
  End Property

  Public Function IsSupported(ByVal path_str As String) As Boolean

    '----- Return ok if path_str refers to a supported audio file

    Dim ext_idx_int As Integer
    Dim ext_str As String

    IsSupported = False
    clear_error()

    '----- Is this file an audio file?
    ext_str = Path.GetExtension(path_str)
    If Len(ext_str) Then
      For ext_idx_int = 0 To UBound(SUPPORTED_FORMATS)
        ' The extension is lower-cased before comparing, so "Song.MP3" gives ".mp3" and matches; a
        ' path without an extension gives an empty string and returns False.
        If "." & SUPPORTED_FORMATS(ext_idx_int) = LCase(ext_str) Then
          IsSupported = True
          Exit For
        End If
      Next ext_idx_int
    End If
  End Function

  Public Overrides ReadOnly Property ChannelInfo() As CAudio.Channel_Info
    Get
      ChannelInfo = CommonServer.Audio_obj.ChannelInfo(Me.mSrcStream_int)
    End Get
  End Property ' ChannelInfo()

  Public Overrides Sub Close()
    ' The 0 check lets Close run repeatedly, and the Audio_obj check covers the case where the
    ' audio object is already gone.
    If Me.mSrcStream_int <> 0 Then
      If Not CommonServer.Audio_obj Is Nothing Then
        CommonServer.Audio_obj.CloseStream(Me.mSrcStream_int)
      End If
      Me.mSrcStream_int = 0
    End If
  End Sub ' Close()

  Public Function SetSourceFolder(ByVal path_str As String, ByVal recursive_bool As Boolean) As Boolean

    '----- Return the timestamp-sorted list of files currently in folder path_str

    Dim files_str_obj As Collection = New Collection

    Dim where_str As String = Nothing

    ' Gives "*.mp3|*.ogg|*.wav" for the current list.
    Dim search_pattern_str As String = "*." & Join(SUPPORTED_FORMATS, "|*.")

    clear_error()

    If GetFolderContents(path_str, search_pattern_str, recursive_bool, files_str_obj, where_str) Then
      ' An empty result keeps the previous folder and list, so reading carries on with the old
      ' files.
      If files_str_obj.Count > 0 Then
        SyncLock (Me.mSrcFilesLocked_obj)
          Me.mSourceFolder_str = path_str
          Me.mSourceFiles_obj = files_str_obj
        End SyncLock
      Else
        set_error("SourceFolder", "no audio files in folder " & path_str, -1)
      End If
    Else
      set_error("GetFolderContents", where_str, -1)
    End If

    ' True only when neither error branch ran.
    Return Me.ErrorCode = 0

  End Function ' SetSourceFolder()

  Public Overrides Function GetMoreData(ByRef out_samples_int As Integer, ByRef out_meta_obj As CMetaInfo) As Byte()

    ' Static locals keep this instance's reading position between calls.
    Static src_file_str As String
    Static src_file_idx_int As Integer = -1
    Static start_request_bool As Boolean = True
    Static total_frames_int As Integer = 0
    Static requested_frames_int As Integer = 0 ' Frames = samples / channels (1 frame = 1 sample in mono, 2 samples in stereo)
    Static new_file_bool As Boolean = False

    Dim exit_loop_bool As Boolean
    Dim last_file_str As String

    If requested_frames_int = 0 Then
      ' Computed once on the first call; with a SamplingRate of 44100 this is 88200 frames per
      ' read.
      requested_frames_int = Me.SamplingRate * 2 ' Buffer at most two seconds of sound from the file
    End If

    out_samples_int = 0 ' Default
    out_meta_obj = Nothing ' Default
    clear_error()

    If start_request_bool Then

      '----- Next file
      exit_loop_bool = False
      last_file_str = ""
      Do While Not exit_loop_bool
        SyncLock (Me.mSrcFilesLocked_obj)
          ' Round-robin over the list: starting from -1 the first pick is 0, and with 3 files the
          ' index runs 0, 1, 2, then back to 0. The Collection is 1-based, hence the +1 below.
          If src_file_idx_int >= Me.mSourceFiles_obj.Count - 1 Then
            src_file_idx_int = 0
          Else
            src_file_idx_int += 1
          End If


          src_file_str = Me.mSourceFiles_obj(src_file_idx_int + 1)
        End SyncLock
        ' Coming round again to the first file that failed means every file in between failed too,
        ' so the search stops with ALL_AUDIO_UNREADABLE instead of looping forever.
        If src_file_str = last_file_str Then
          set_error("GetMoreData", "all audio files are unreadable", ALL_AUDIO_UNREADABLE)
          Me.mSrcStream_int = 0
          Exit Do
        End If

        Me.mSrcStream_int = CommonServer.Audio_obj.OpenInputFileStream(src_file_str)
        If Me.mSrcStream_int Then
          If Not new_file_bool Then

            'Tag meta-data
            out_meta_obj = New CMetaInfo
            ' For C:\music\song.mp3 this gives Name "song.mp3" and Title "song".
            out_meta_obj.Name = Path.GetFileName(src_file_str)
            out_meta_obj.Title = Path.GetFileNameWithoutExtension(src_file_str)

            'Strongly-typed event (see class' event doc)

            Me.RaiseInputSourceEvent(CInputSource.InputSourceEvents.NEW_FILE, src_file_str)

          End If
          exit_loop_bool = True
          ' Counts the successful reads of the newly opened file.
          total_frames_int = 0
        Else
          set_error("GetMoreData", CommonServer.Audio_obj.ErrorStr)
          ' The first file that failed ends the loop when the index comes round to it again.
          If last_file_str = "" Then last_file_str = src_file_str
        End If
      Loop

      start_request_bool = False

    Else

      'Already running
      exit_loop_bool = True
    End If

    If exit_loop_bool Then
      GetMoreData = get_more_file_pcm_samples(Me.mSrcStream_int, requested_frames_int, out_samples_int)
      ' Zero samples marks end of file and -1 a read error. Both close the stream and set
      ' start_request_bool, so this call returns Nothing and the next call opens the following
      ' file.
      If out_samples_int > 0 Then
        total_frames_int += 1
      Else
        '----- Clean-up with the exhausted file; EOF is out_samples_int = 0 
        CommonServer.Audio_obj.CloseStream(Me.mSrcStream_int)
        Me.mSrcStream_int = 0
        start_request_bool = True
        GetMoreData = Nothing
      End If
    End If

  End Function ' GetMoreData()


  Private Sub clear_error()

    Me.ErrorCode = 0
    Me.ErrorStr = ""

  End Sub ' clear_error()


  Private Sub set_error(ByVal origin_str As String, _
                        ByVal error_str As String, _
                        Optional ByVal error_int As Integer = -1)

    Me.ErrorCode = error_int
    Me.ErrorStr = "CInputFile." & _
                  origin_str & ": " & _
                  error_str

  End Sub ' set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)

  Private Function get_more_file_pcm_samples(ByVal stream_int As Integer, _
                                             ByVal requested_samples_int As Integer, _
                                             ByRef out_samples_int As Integer) As Byte()

    '----- Read data from the current file (may return empty string when over)

    Dim error_obj As Exception

    Try
      ' The function's own return value is passed in to receive the PCM buffer; the returned count
      ' is the number of samples read, 0 at end of file or -1 on error.
      out_samples_int = CommonServer.Audio_obj.ReadInputStream(stream_int, _
                                                               requested_samples_int, _
                                                               get_more_file_pcm_samples)
      If out_samples_int = -1 Then
        set_error("get_more_file_pcm_samples.ReadInputStream", CommonServer.Audio_obj.ErrorStr)
      End If

    Catch error_obj
      set_error("get_more_file_pcm_samples.Exception", error_obj.Message)
      out_samples_int = -1
    End Try

  End Function ' get_more_file_pcm_samples()

End Class ' CInputFile
