Imports System.IO
Imports System.Threading

''' <summary>
''' Drives one upload session. It connects, publishes the index page, runs the image and audio
''' codecs through a mux, watches speed and reconnects after a lost connection.
''' </summary>
Public Class CServer

    ' implementation of start/stop strategy:
    ' - start activity: open connection and stay connected until stop command is received
    ' - stop activity: close connection and disconnect
    ' avoid open/close connection bursts
    Public Enum ServerEvents
        CONNECTING
        CONNECTED
        READY
        SENDING_FILE
        CONNECTION_LOST
        LOW_SPEED
        NORMAL_SPEED
        DISCONNECTED
        STOPPING
        STOPPED
        STATUS_MESSAGE
        AUDIO_FILE
        AUDIO_LIVE
        AUDIO_SYNTH
        IMAGE_FILE
        IMAGE_SIZE
        AUDIO_RECORD_ON
        AUDIO_RECORD_OFF
    End Enum

    Public Enum AudioSources
        MUTE
        LIVE
        FILES
        SYNTH
    End Enum

    Public Shared Trace_obj As New TraceSwitch("CServer", "CServer")

    Private Const GENERAL_TIMEOUT As Integer = 60000    ' 1 min
    Private Const MUX_PERIOD As Integer = 500           ' 1/2 sec

    ''' <summary>
    ''' When set, no reconnect follows a stop.
    ''' </summary>
    Private mExitRequest_bool As Boolean = False
    Private mCancelTransfer_bool As Boolean = False
    Private mLastTransferEvent_int As CUpload.UploadEvents = CUpload.UploadEvents.READY
    Private WithEvents timMux_obj As Timers.Timer
    Private WithEvents timReconnect_obj As Timers.Timer
    Private mMux_obj As CMux
    Private WithEvents mCodecJpg_obj As CodecJpg
    Private WithEvents mCodecVorbis_obj As CodecVorbis
    Private WithEvents mTransfer_obj As CUpload
    Private mReceivedReadySignal_bool As Boolean = False
    Private mSentLowSpeedSignal_bool As Boolean
    Private mAudioSource_int As AudioSources
    Private mLiveAudioInputLevel_int As Integer
    Private mAudioFolder_str As String
    Private mAudioPlayback_bool As Boolean
    Private mAudioPlaybackLevel_int As Integer
    Private mRecord_bool As Boolean
    Private mRecordFolder_str As String
    Private mManager_obj As CManage

    Public FtpUrl_str As String
    Public FtpUser_str As String
    Public FtpPassword_str As String
    Public FtpPassive_bool As Boolean
    Public FtpRetryEnabled_bool As Boolean
    Public FtpRetryDelay_int As Integer
    Public SessionKey_str As String
    Public SendAudio_bool As Boolean
    Public LiveAudioDeviceNumber_int As Integer
    Public LiveAudioInputNumber_int As UInteger
    Public AudioSpeed_int As Integer
    Public AudioTiming_int As Integer
    Public RecurseAudioFolder_bool As Boolean
    Public SendImage_bool As Boolean
    Public ImageSpeed_int As Integer
    Public ImageQuality_int As Integer
    Public ImageWidth_int As Integer
    Public ImageHeight_int As Integer
    Public ImageTiming_int As Integer
    Public ImageFolder_str As String
    Public RecurseImageFolder_bool As Boolean

    Public Event ServerEvent(ByVal id_event_int As ServerEvents, ByVal text_str As String)

    Public Sub New()
        timMux_obj = New Timers.Timer
        timMux_obj.Enabled = False
        timReconnect_obj = New Timers.Timer
        timReconnect_obj.Enabled = False
        mTransfer_obj = New CUpload
        mCodecJpg_obj = Nothing
        mCodecVorbis_obj = Nothing
    End Sub

    Property ServerManager() As CManage
        Get
            Return mManager_obj
        End Get
        Set(ByVal value As CManage)
            mManager_obj = value
        End Set
    End Property

    Property ExitRequest() As Boolean
        Get
            Return mExitRequest_bool
        End Get
        Set(ByVal value As Boolean)
            mExitRequest_bool = value
        End Set
    End Property

    ReadOnly Property StatsAverageSpeed() As Single
        Get
            StatsAverageSpeed = mTransfer_obj.StatsAverageSpeed()
        End Get
    End Property

    ''' <summary>
    ''' Valid only while the audio codec exists, which is only while started with SendAudio_bool.
    ''' </summary>
    ReadOnly Property AudioFilesCount() As Integer
        Get
            AudioFilesCount = mCodecVorbis_obj.SourceFilesCount()
        End Get
    End Property

    ReadOnly Property ImageFilesCount() As Integer
        Get
            ImageFilesCount = mCodecJpg_obj.SourceFilesCount()
        End Get
    End Property

    Property UploadSpeed() As Single
        Get
            UploadSpeed = mTransfer_obj.UploadSpeed()
        End Get
        Set(ByVal value As Single)
            mTransfer_obj.UploadSpeed = value
        End Set
    End Property

    Property AudioSource() As AudioSources
        Get
            AudioSource = mAudioSource_int
        End Get
        Set(ByVal value As AudioSources)
            Dim codec_source_int As CodecVorbis.AudioSources

            ' Reassigning the current source is ignored, so the codec is not reconfigured and the
            ' audio folder is not rescanned.
            If value = mAudioSource_int Then Exit Property
            mAudioSource_int = value
            If Not mCodecVorbis_obj Is Nothing Then
                Select Case value
                    ' MUTE sets nothing, so codec_source_int keeps its zero default value and that
                    ' is what the codec receives.
                    Case AudioSources.MUTE
                    Case AudioSources.LIVE
                        ' Before READY has been received, LIVE is served as SYNTH.
                        ' process_network_message switches it to LIVE when READY arrives.
                        If mReceivedReadySignal_bool Then
                            codec_source_int = CodecVorbis.AudioSources.LIVE
                        Else
                            codec_source_int = CodecVorbis.AudioSources.SYNTH
                        End If
                    Case AudioSources.FILES
                        codec_source_int = CodecVorbis.AudioSources.FILE
                        mCodecVorbis_obj.SetSourceFolder(mAudioFolder_str, Me.RecurseAudioFolder_bool)
                    Case AudioSources.SYNTH
                        codec_source_int = CodecVorbis.AudioSources.SYNTH
                End Select
                mCodecVorbis_obj.AudioSource = codec_source_int
            End If
        End Set
    End Property

    Property LiveAudioInputLevel_int() As Integer
        Get
            LiveAudioInputLevel_int = mLiveAudioInputLevel_int
        End Get
        Set(ByVal Value As Integer)
            mLiveAudioInputLevel_int = Value
            If Not mCodecVorbis_obj Is Nothing Then
                ' Applied immediately only while the audio codec exists. Otherwise the value is
                ' stored and start_sending_data applies it.
                CommonServer.Audio_obj.SetInputVolume(mLiveAudioInputLevel_int)
            End If
        End Set
    End Property

    Property AudioPlayback_bool() As Boolean
        Get
            Return mAudioPlayback_bool
        End Get
        Set(ByVal Value As Boolean)
            mAudioPlayback_bool = Value
            If Not mCodecVorbis_obj Is Nothing Then
                If mAudioPlayback_bool Then
                    mCodecVorbis_obj.SetPlaybackVolume(AudioPlaybackLevel_int)
                    mCodecVorbis_obj.Playback = True
                Else
                    mCodecVorbis_obj.Playback = False
                End If
            End If
        End Set
    End Property

    Property AudioPlaybackLevel_int() As Integer
        Get
            Return mAudioPlaybackLevel_int
        End Get
        Set(ByVal Value As Integer)
            mAudioPlaybackLevel_int = Value
            If Not mCodecVorbis_obj Is Nothing Then
                mCodecVorbis_obj.SetPlaybackVolume(AudioPlaybackLevel_int)
            End If
        End Set
    End Property

    Property AudioFolder() As String
        Get
            AudioFolder = mAudioFolder_str
        End Get
        Set(ByVal Value As String)
            ' An invalid folder keeps the previous value and only raises a status message.
            If My.Computer.FileSystem.DirectoryExists(Value) Then
                mAudioFolder_str = Value
            Else
                Me.raise_event(ServerEvents.STATUS_MESSAGE, "audio folder not found " & Value)
            End If
        End Set
    End Property

    Property RecordFolder() As String
        Get
            Return mRecordFolder_str
        End Get
        Set(ByVal Value As String)
            ' An invalid folder keeps the previous value. A valid one is passed to a running codec
            ' immediately.
            If My.Computer.FileSystem.DirectoryExists(Value) Then
                mRecordFolder_str = Value
                If Not mCodecVorbis_obj Is Nothing Then
                    mCodecVorbis_obj.RecordFolder = mRecordFolder_str
                End If
            Else
                Me.raise_event(ServerEvents.STATUS_MESSAGE, "record folder not found " & Value)
            End If
        End Set
    End Property

    Property Record() As Boolean
        Get
            Return mRecord_bool
        End Get
        Set(ByVal Value As Boolean)
            mRecord_bool = Value
            If Not mCodecVorbis_obj Is Nothing Then
                mCodecVorbis_obj.Record = mRecord_bool
            End If
        End Set
    End Property

    Function StartServer() As Boolean
        Dim res_bool As Boolean = False

        ' Reset per start, including every reconnect started from timReconnect_Elapsed.
        mCancelTransfer_bool = False
        mReceivedReadySignal_bool = False
        mSentLowSpeedSignal_bool = False
        raise_event(ServerEvents.CONNECTING, "")
        If connect() Then
            If upload_files(True) Then
                If start_sending_data() Then
                    raise_event(ServerEvents.CONNECTED, "started")
                    res_bool = True
                Else
                    raise_event(ServerEvents.STOPPING, "start failed")
                    ' Teardown also disconnects and uploads the offline index, because the
                    ' connection is already open at this point.
                    stop_sending_data()
                    raise_event(ServerEvents.STOPPED, "")
                End If
            Else
                raise_event(ServerEvents.STOPPING, "start failed")
                stop_sending_data()
                raise_event(ServerEvents.STOPPED, "")
            End If
        Else
            raise_event(ServerEvents.STOPPED, "")
            ' A retry is scheduled only when the connection itself fails. Failures after
            ' connecting stop without retrying.
            If FtpRetryEnabled_bool And Not mCancelTransfer_bool Then reconnect()
        End If
        Return res_bool
    End Function

    Sub StopServer()
        ' Sets a flag and drops a pending reconnect. The mux tick performs the stop, so this has no
        ' other effect until the mux timer is running.
        Me.timReconnect_obj.Enabled = False
        mCancelTransfer_bool = True
    End Sub

    ''' <summary>
    ''' Requires a running audio codec. mCodecVorbis_obj is Nothing unless audio is being sent.
    ''' </summary>
    Function ReloadAudioFolder(ByRef err_description_out_str As String) As Boolean
        mCodecVorbis_obj.SetSourceFolder(mAudioFolder_str, Me.RecurseAudioFolder_bool)
        err_description_out_str = mCodecVorbis_obj.ErrorStr
        Return (mCodecVorbis_obj.ErrorCode = 0)
    End Function

    ''' <summary>
    ''' Requires a running image codec. mCodecJpg_obj is Nothing unless images are being sent.
    ''' </summary>
    Function ReloadImageFolder(ByRef err_description_out_str As String) As Boolean
        mCodecJpg_obj.SetSourceFolder(Me.ImageFolder_str, Me.RecurseImageFolder_bool)
        err_description_out_str = mCodecJpg_obj.ErrorStr
        Return (mCodecJpg_obj.ErrorCode = 0)
    End Function

    Function GetLevels(ByRef out_left_level_sng As Single, ByRef out_right_level_sng As Single) As Boolean
        Dim res_bool As Boolean = False

        ' Returns False when no audio codec is running.
        If Not mCodecVorbis_obj Is Nothing Then
            res_bool = mCodecVorbis_obj.GetLevels(out_left_level_sng, out_right_level_sng)
        End If
        Return res_bool
    End Function

    ''' <summary>
    ''' Runs every MUX_PERIOD on a thread-pool thread, because the timer has no SynchronizingObject.
    ''' ServerEvent handlers therefore run off the UI thread and must marshal to it themselves.
    ''' </summary>
    Private Sub timMux_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timMux_obj.Elapsed
        Dim actual_speed_sng As Single

        ' StopServer and a lost connection only set mCancelTransfer_bool. The actual teardown
        ' happens here on the next tick, up to 500 ms later.
        If Not mCancelTransfer_bool Then
            actual_speed_sng = StatsAverageSpeed()
            ' A zero average means no transfer statistics yet, so the low/normal speed check is
            ' skipped.
            If actual_speed_sng > 0.0F Then
                ' Low speed means below 97% of the target. For example, with UploadSpeed 64 the
                ' threshold is 62.08 Kb/s. LOW_SPEED and NORMAL_SPEED are edge-triggered and
                ' raised once per crossing.
                If actual_speed_sng < (0.97 * UploadSpeed) Then
                    If Not mSentLowSpeedSignal_bool Then
                        RaiseEvent ServerEvent(ServerEvents.LOW_SPEED, "low transfer speed: " & actual_speed_sng & " Kb/s")
                        mSentLowSpeedSignal_bool = True
                    End If
                Else
                    If mSentLowSpeedSignal_bool Then
                        RaiseEvent ServerEvent(ServerEvents.NORMAL_SPEED, "transfer speed ok: " & actual_speed_sng & " Kb/s")
                        mSentLowSpeedSignal_bool = False
                    End If
                End If
            End If
            Me.mMux_obj.Acquire(MUX_PERIOD)
        Else
            raise_event(ServerEvents.STOPPING, "")
            stop_sending_data()
            raise_event(ServerEvents.STOPPED, "")
            If Not mExitRequest_bool Then
                ' Automatic reconnect only follows a stop caused by CONNECTION_LOST. A user stop
                ' leaves some other event as the last one, and an exit request blocks reconnect
                ' entirely.
                If mLastTransferEvent_int = CUpload.UploadEvents.CONNECTION_LOST And FtpRetryEnabled_bool Then reconnect()
            End If
        End If
    End Sub

    Private Sub timReconnect_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timReconnect_obj.Elapsed
        ' Disarm first so the timer fires once. StartServer re-arms it through reconnect if the
        ' connection fails again.
        Me.timReconnect_obj.Enabled = False
        StartServer()
    End Sub

    Private Sub UploadEvent(ByVal id_event_int As CUpload.UploadEvents, ByVal text_str As String) Handles mTransfer_obj.UploadEvent
        Me.process_network_message(id_event_int, text_str)
    End Sub

    Private Sub process_network_message(ByVal id_event_int As Integer, ByVal text_str As String)
        Select Case id_event_int
            Case CUpload.UploadEvents.CONNECTING
                raise_event(ServerEvents.CONNECTING, "connecting (" & text_str & ")")
            Case CUpload.UploadEvents.CONNECTED
                raise_event(ServerEvents.CONNECTED, "connected")
            Case CUpload.UploadEvents.CONNECTION_LOST
                raise_event(ServerEvents.CONNECTION_LOST, "connection lost (" & text_str & ")")
                raise_event(ServerEvents.STOPPING, "")
                ' Setting the cancel flag hands teardown to the next mux tick, which then
                ' reconnects because mLastTransferEvent_int is set to CONNECTION_LOST below.
                mCancelTransfer_bool = True
            Case CUpload.UploadEvents.DISCONNECTED
                If Len(text_str) > 0 Then text_str = " (" & text_str & ")"
                text_str = "disconnected" & text_str
                raise_event(ServerEvents.DISCONNECTED, text_str)
            Case CUpload.UploadEvents.READY
                ' LIVE audio starts out as SYNTH, and the real input is switched in only once the
                ' upload reports READY.
                If mAudioSource_int = AudioSources.LIVE AndAlso Me.mCodecVorbis_obj.AudioSource = CodecVorbis.AudioSources.SYNTH Then
                    mCodecVorbis_obj.AudioSource = CodecVorbis.AudioSources.LIVE
                End If
                mReceivedReadySignal_bool = True
                raise_event(ServerEvents.READY, "")
            Case CUpload.UploadEvents.SENDING_FILE
                raise_event(ServerEvents.SENDING_FILE, CStr(mTransfer_obj.StatsTotalTransfered_lng))
        End Select
        ' Recorded after every network message, so the mux tick can tell a lost connection from a
        ' normal stop.
        mLastTransferEvent_int = CType(id_event_int, CUpload.UploadEvents)
    End Sub

    Private Sub mCodecJpg_obj_CodecEvent(ByVal id_event_int As CodecJpg.CodecEvents, ByVal text_str As String) Handles mCodecJpg_obj.CodecEvent
        Dim event_id As ServerEvents

        Select Case id_event_int
            Case CodecJpg.CodecEvents.NEW_FILE
                event_id = ServerEvents.IMAGE_FILE
            Case CodecJpg.CodecEvents.PACKET_SIZE
                event_id = ServerEvents.IMAGE_SIZE
        End Select
        raise_event(event_id, text_str)
    End Sub

    Private Sub mCodecVorbis_obj_CodecEvent(ByVal id_event_int As CodecVorbis.CodecEvents, ByVal text_str As String) Handles mCodecVorbis_obj.CodecEvent
        Dim event_id As ServerEvents

        Select Case id_event_int
            Case CodecVorbis.CodecEvents.AUDIO_RECORD_OFF
                event_id = ServerEvents.AUDIO_RECORD_OFF
            Case CodecVorbis.CodecEvents.AUDIO_RECORD_ON
                event_id = ServerEvents.AUDIO_RECORD_ON
            Case Else
                event_id = ServerEvents.STATUS_MESSAGE
        End Select
        raise_event(event_id, text_str)
    End Sub

    Private Sub mCodecVorbis_obj_SourceEvent(ByVal id_event_int As CInputSource.InputSourceEvents, ByVal text_str As String) Handles mCodecVorbis_obj.SourceEvent
        Dim event_id As ServerEvents

        Select Case id_event_int
            Case CInputSource.InputSourceEvents.NEW_FILE
                event_id = ServerEvents.AUDIO_FILE
            Case CInputSource.InputSourceEvents.LIVE_AUDIO
                event_id = ServerEvents.AUDIO_LIVE
            Case CInputSource.InputSourceEvents.SYNTH_AUDIO
                event_id = ServerEvents.AUDIO_SYNTH
            Case CInputSource.InputSourceEvents.STATUS_MESSAGE
                event_id = ServerEvents.STATUS_MESSAGE
            Case Else
                event_id = ServerEvents.STATUS_MESSAGE
        End Select
        raise_event(event_id, text_str)
    End Sub

    Private Function connect() As Boolean
        Dim url_host As CFtp.HostInfo = Nothing
        Dim url_dir_str As String = Nothing
        Dim res_bool As Boolean

        res_bool = parse_url(FtpUrl_str, url_host.hostname_str, url_dir_str)
        url_host.usr_str = FtpUser_str
        url_host.pwd_str = FtpPassword_str
        If res_bool Then
            With mTransfer_obj
                .Title = Me.mManager_obj.IdxTitle
                ' The connect and reconnect retry counts are passed to the uploader on every
                ' connect.
                .MaxConnectRetries = 2
                .MaxReconnectRetries = 9
                .UploadSpeed = total_speed()
                .EncryptionKey = SessionKey_str
                ' PingUrl is touched only when the manager is enabled. Otherwise the previous
                ' value stays.
                If mManager_obj.Enabled Then
                    Dim ping_url_str As String = Nothing
                    If mManager_obj.GetInfo(CManage.MANAGER_SCRIPTS.SCRIPT_PING, ping_url_str, "") Then
                        .PingUrl = ping_url_str
                    Else
                        .PingUrl = ""
                    End If
                End If
                .CompCode = My.Settings.InstallCode
                res_bool = .Connect(url_host, FtpPassive_bool, GENERAL_TIMEOUT, url_dir_str)
            End With
        Else
            raise_event(ServerEvents.STATUS_MESSAGE, "invalid or missing URL")
        End If
        Return res_bool
    End Function

    Private Sub reconnect()
        With Me.timReconnect_obj
            ' FtpRetryDelay_int is in seconds, so 30 gives 30000 ms. It must be positive, because
            ' Timers.Timer rejects an Interval of zero or less.
            .Interval = FtpRetryDelay_int * 1000
            .Enabled = True
        End With
    End Sub

    Private Function parse_url(ByVal url_str As String, ByRef out_host_str As String, ByRef out_dir_str As String) As Boolean
        Dim pos_int As Integer
        Dim res_bool As Boolean

        url_str = Trim(url_str)
        ' Expects host[/dir] with no scheme. For example, "host/www/live/" gives host "host" and
        ' dir "/www/live", and "host" or "host/" gives dir "/". Empty or blank input gives False
        ' with both outputs empty.
        If Len(url_str) Then
            pos_int = InStr(url_str, "/")
            If pos_int Then
                ' InStr is 1-based and Substring is 0-based, so pos_int - 1 is the host length.
                ' Mid keeps the leading slash in the directory.
                out_host_str = url_str.Substring(0, pos_int - 1)
                out_dir_str = Mid(url_str, pos_int)
                ' Trailing slashes are stripped, but a lone "/" is kept as the root directory.
                While out_dir_str.Length > 1 And out_dir_str.EndsWith("/")
                    out_dir_str = out_dir_str.Substring(0, out_dir_str.Length - 1)
                End While
            Else
                out_host_str = url_str
                out_dir_str = "/"
            End If
            res_bool = True
        Else
            out_host_str = ""
            out_dir_str = ""
            res_bool = False
        End If
        Return res_bool
    End Function

    Private Function upload_files(ByVal start_index_bool As Boolean) As Boolean
        Dim local_combo_file_str, start_index_file_str As String
        Dim dir_str As String
        Dim images_str(,) As String
        Dim editor_obj As CEditor
        Dim keywords_str As String
        Dim idx_image_str As String
        Dim idx_user_img_str As String
        Dim files_ok_bool As Boolean = False

        raise_event(ServerEvents.STATUS_MESSAGE, "updating")

        dir_str = System.AppDomain.CurrentDomain.BaseDirectory & "data\"
        ' The rows are files to upload. Column 0 is the local path and column 1 is the remote
        ' name.
        ReDim images_str(3, 1)
        idx_image_str = Trim(Me.mManager_obj.IdxImage)
        local_combo_file_str = dir_str & "index.png"
        If Len(idx_image_str) = 0 Then idx_image_str = local_combo_file_str
        ' The user index image is uploaded as "index_usr" plus its own extension, and the page
        ' refers to it through usr_img.
        idx_user_img_str = "index_usr" & Path.GetExtension(idx_image_str)
        images_str(0, 0) = dir_str & "GarveNex_Setup.msi"
        images_str(0, 1) = Path.GetFileName(images_str(0, 0))
        images_str(1, 0) = local_combo_file_str
        images_str(1, 1) = Path.GetFileName(images_str(1, 0))
        images_str(2, 0) = idx_image_str
        images_str(2, 1) = idx_user_img_str
        ' Create the HTM file and upload it to the site
        start_index_file_str = dir_str & "index.htm"
        images_str(3, 0) = start_index_file_str
        If Len(Trim(Me.mManager_obj.IdxPage)) Then
            images_str(3, 1) = Path.GetFileName(Trim(Me.mManager_obj.IdxPage))
        Else
            images_str(3, 1) = Path.GetFileName(images_str(3, 0))
        End If

        editor_obj = New CEditor()

        keywords_str = Trim(Me.mManager_obj.IdxKeywords)
        If Len(keywords_str) > 0 Then
            ' Each line becomes one keyword. ",," is collapsed in a single pass, so "a,,b" becomes
            ' "a,b", but three consecutive commas still leave two.
            keywords_str = Replace(keywords_str, vbCrLf, ",")
            keywords_str = Replace(keywords_str, ",,", ",")
        End If
        With editor_obj
            editor_obj("title") = Trim(Me.mManager_obj.IdxTitle)
            editor_obj("keywords") = keywords_str
            editor_obj("description") = Trim(Me.mManager_obj.IdxDescription)
            editor_obj("usr_img") = idx_user_img_str
            ' The time is converted to UTC first because the "R" (RFC 1123) format always labels
            ' it GMT. Both dates receive the same current time.
            editor_obj("online_date") = Format$(TimeZone.CurrentTimeZone.ToUniversalTime(Now), "R")
            editor_obj("offline_date") = Format$(TimeZone.CurrentTimeZone.ToUniversalTime(Now), "R")
            editor_obj("img_bw") = CStr(IIf(Me.SendImage_bool, Me.ImageSpeed_int, 0))
            editor_obj("mp3_bw") = CStr(IIf(Me.SendAudio_bool, Me.AudioSpeed_int, 0))
            editor_obj("tot_bw") = CStr(mTransfer_obj.UploadSpeed())
            ' True selects the start template. stop_sending_data passes False to publish the stop
            ' page.
            files_ok_bool = .Substitute(dir_str & CStr(IIf(start_index_bool, "index_start.tpl", "index_stop.tpl")), start_index_file_str)
            If Not files_ok_bool Then
                raise_event(ServerEvents.STATUS_MESSAGE, "upload_files failed: " & editor_obj.ErrorStr)
            End If
        End With
        If files_ok_bool Then
            Dim page_dir_str As String
            page_dir_str = Nothing
            ' Only the directory part of the URL is needed here. The host output is discarded.
            files_ok_bool = parse_url(Me.FtpUrl_str, "", page_dir_str)
            If files_ok_bool Then
                files_ok_bool = mTransfer_obj.UploadChangedFiles(images_str, page_dir_str)
                If Not files_ok_bool Then
                    raise_event(ServerEvents.STATUS_MESSAGE, "upload_files failed: " & mTransfer_obj.ErrorStr)
                End If
            Else
                raise_event(ServerEvents.STATUS_MESSAGE, "invalid or missing URL")
            End If
        End If
        Return files_ok_bool
    End Function

    Private Function start_sending_data() As Boolean
        Dim res_bool As Boolean = False

        ' The mux channels are 0 for image and 1 for audio, and each codec gets its adapter with
        ' its own speed share.
        mMux_obj = New CMux(mTransfer_obj)
        If Me.SendImage_bool Then
            mCodecJpg_obj = New CodecJpg
            With mCodecJpg_obj
                .Adapter = Me.mMux_obj.NewAdapter(0, Me.ImageSpeed_int, JPG_MEDIA_TYPE)
                .Adapter.Quality = Me.ImageQuality_int
                .Adapter.Width = Me.ImageWidth_int
                .Adapter.Height = Me.ImageHeight_int
                ' A missing or unreadable image folder fails the whole start, and audio is then
                ' not started.
                If .SetSourceFolder(ImageFolder_str, Me.RecurseImageFolder_bool) Then
                    .StartCodec(ImageTiming_int * 1000)
                    res_bool = True
                End If
                If Not res_bool Then
                    raise_event(ServerEvents.STATUS_MESSAGE, .ErrorStr)
                End If
            End With
        Else
            mCodecJpg_obj = Nothing
            res_bool = True
        End If
        ' Audio is configured only if image setup succeeded. Otherwise the else branch disposes
        ' any codec left over.
        If res_bool And Me.SendAudio_bool Then
            mCodecVorbis_obj = New CodecVorbis
            With mCodecVorbis_obj
                Select Case Me.mAudioSource_int
                    Case AudioSources.MUTE
                    Case AudioSources.LIVE
                        .AudioSource = CodecVorbis.AudioSources.SYNTH
                    Case AudioSources.FILES
                        .AudioSource = CodecVorbis.AudioSources.FILE
                        res_bool = .SetSourceFolder(mAudioFolder_str, Me.RecurseAudioFolder_bool)
                    Case AudioSources.SYNTH
                        .AudioSource = CodecVorbis.AudioSources.SYNTH
                End Select
                If res_bool AndAlso Me.mAudioSource_int = AudioSources.LIVE Then
                    If CommonServer.Audio_obj.SetInputDevice(Me.LiveAudioDeviceNumber_int, Me.LiveAudioInputNumber_int) Then
                        res_bool = CommonServer.Audio_obj.SetInputVolume(Me.LiveAudioInputLevel_int)
                    Else
                        res_bool = False
                    End If
                End If
                If res_bool Then
                    .Adapter = Me.mMux_obj.NewAdapter(1, Me.AudioSpeed_int, VORBIS_MEDIA_TYPE)
                    .Adapter.SamplingRate = CodecVorbis.ComputeSamplingRate(Me.AudioSpeed_int)
                    .Adapter.Bitrate = CodecVorbis.ComputeBitRate(Me.AudioSpeed_int)
                End If
                If res_bool Then
                    .RecordFolder = Me.mRecordFolder_str
                    .Record = Me.mRecord_bool
                    ' The volume is set before playback is enabled, so playback starts at the
                    ' configured level.
                    If Me.AudioPlayback_bool Then .SetPlaybackVolume(Me.AudioPlaybackLevel_int)
                    .Playback = Me.AudioPlayback_bool
                    If .ErrorCode = 0 Then .StartCodec(Me.AudioTiming_int * 1000)
                    res_bool = (.ErrorCode = 0)
                End If
                If Not res_bool Then
                    raise_event(ServerEvents.STATUS_MESSAGE, .ErrorStr)
                End If
            End With
        Else
            If Not mCodecVorbis_obj Is Nothing Then mCodecVorbis_obj.Dispose()
            mCodecVorbis_obj = Nothing
        End If
        ' A failed management-server update also fails the start, so the mux is never started.
        If res_bool AndAlso Me.mManager_obj.Enabled Then
            Dim cpu_code_str As String
            Dim error_str As String
            Dim message_str As String
            Dim idx_max_conn_str As String
            Dim idx_password As String
            Dim idx_set_url_str As String
            Dim url_idx_max_conn_str As String

            cpu_code_str = My.Settings.InstallCode
            idx_password = Nothing
            idx_set_url_str = Nothing
            error_str = Nothing
            url_idx_max_conn_str = CManage.SERVER_MANAGEMENT_REQUESTFIELD_MaxConnections
            idx_max_conn_str = Me.mManager_obj.MaxConnections
            If Me.mManager_obj.GetInfo(CManage.MANAGER_SCRIPTS.SCRIPT_SET, idx_set_url_str, idx_password) Then
                res_bool = Me.mManager_obj.UpdateSetting(cpu_code_str, "<SECURITY_KEY>", idx_set_url_str, idx_password, url_idx_max_conn_str, idx_max_conn_str, error_str)
            Else
                error_str = "Missing management server URL or password"
                res_bool = False
            End If
            message_str = "Management server setting """ & url_idx_max_conn_str & """ "
            If res_bool Then
                message_str &= "updated"
            Else
                message_str &= "not updated: " & error_str
            End If
            Me.raise_event(ServerEvents.STATUS_MESSAGE, message_str)
        End If
        If res_bool Then
            If mMux_obj.StartMux() Then
                Thread.Sleep(MUX_PERIOD)
                With timMux_obj
                    ' Sleep one mux period before arming the timer, so the first speed check and
                    ' Acquire come at least 1 s after StartMux (500 ms sleep plus the 500 ms
                    ' interval).
                    .Interval = MUX_PERIOD
                    .Enabled = True
                End With
                res_bool = True
            Else
                raise_event(ServerEvents.STATUS_MESSAGE, mMux_obj.ErrorStr)
                res_bool = False
            End If
        End If
        Return res_bool
    End Function

    Private Function stop_sending_data() As Boolean
        Dim res_bool As Boolean = True

        ' The mux timer goes off first so no tick calls Acquire on a mux that is being stopped.
        timMux_obj.Enabled = False
        If Me.SendImage_bool And Not mCodecJpg_obj Is Nothing Then mCodecJpg_obj.StopCodec()
        If Me.SendAudio_bool And Not mCodecVorbis_obj Is Nothing Then mCodecVorbis_obj.StopCodec()
        If Not mMux_obj Is Nothing Then mMux_obj.StopMux()
        ' The offline page is published only while a connection still exists. After a lost
        ' connection the site keeps the start page.
        If mTransfer_obj.Status = CUpload.ConnectionStatus.CONNECTED Or mTransfer_obj.Status = CUpload.ConnectionStatus.CONNECTING Then
            ' Order matters: stop the stream, upload the stop-template index over the same
            ' connection, then close.
            mTransfer_obj.Quit(True)
            upload_files(False)
            mTransfer_obj.Close()
        End If
        mMux_obj = Nothing
        mCodecJpg_obj = Nothing
        If Not mCodecVorbis_obj Is Nothing Then
            mCodecVorbis_obj.Dispose()
            mCodecVorbis_obj = Nothing
        End If
        ' Always returns True. Failures inside the teardown are not reported here.
        Return res_bool
    End Function

    ''' <summary>
    ''' The image and audio speeds are summed only for enabled streams. For example, 48 + 16 gives
    ''' 64, and with neither enabled it gives 0.
    ''' </summary>
    Private Function total_speed() As Single
        Dim total_speed_sng As Single

        total_speed_sng = 0.0F
        If Me.SendImage_bool Then total_speed_sng += Me.ImageSpeed_int
        If Me.SendAudio_bool Then total_speed_sng += Me.AudioSpeed_int
        Return total_speed_sng
    End Function

    Private Sub raise_event(ByVal event_id As ServerEvents, ByVal text_str As String)
        RaiseEvent ServerEvent(event_id, text_str)
    End Sub

End Class
