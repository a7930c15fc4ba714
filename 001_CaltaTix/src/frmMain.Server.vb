' Connects the form's controls to the server object mServer_obj. The ftp_url property joins the
' FTP host and directory boxes into one "host/path" string, and its setter splits such a string
' back into them. start_connection copies every FTP, image and audio setting into mServer_obj and
' calls StartServer, but only when image or audio broadcasting is on. The small predicates read
' form state from a checkbox, the selected audio source or the Boolean kept in a control's Tag.
' print_status appends time-stamped lines to the status list.
Imports System.Web.HttpUtility
Imports System.ComponentModel
Imports Microsoft.Win32
Imports DSoundLib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MUTE is the only value that turns audio broadcasting off, through
    ''' is_audio_broadcast_enabled.
    ''' </summary>
    Public Enum AudioSources
        MUTE = 0
        LIVE = 1
        FILES = 2
        SYNTH = 3
    End Enum

    Public Delegate Sub ProcessEvent(ByVal message_int As CServer.ServerEvents, ByVal text_str As String)
    '	--------------------------------------------------------------------------------------------	'
    '	:																							: '
    '	: SERVER																					: '
    '	:																							: '
    '	--------------------------------------------------------------------------------------------	'
    Private Property ftp_url() As String
        Get

            Dim url_host_str As String = Trim(TxtFtpHost.Text)
            Dim url_path_str As String = Trim(txtFtpDir.Text)
            Dim pos_int As Integer

            ' Leading slashes are dropped and anything from a later slash onward is cut off,
            ' repeating until no slash remains. For example, "//host/a" becomes "/host/a", then
            ' "host/a", then "host".
            Do
                pos_int = InStr(url_host_str, "/")
                If pos_int > 0 Then
                    If pos_int = 1 Then
                        url_host_str = Mid(url_host_str, 2)
                    Else
                        url_host_str = Mid(url_host_str, 1, pos_int - 1)
                    End If
                End If
            Loop While pos_int

            If Len(url_path_str) > 0 Then
                If Mid(url_path_str, 1, 1) <> "/" Then
                    url_path_str = "/" & url_path_str
                End If
                ' Trailing slashes are trimmed, but a lone "/" is kept. For example, "pub//"
                ' becomes "/pub//" and then "/pub".
                While Len(url_path_str) > 1 AndAlso Microsoft.VisualBasic.Right(url_path_str, 1) = "/" 'if root dir only then keep
                    url_path_str = Mid(url_path_str, 1, Len(url_path_str) - 1)
                End While
            Else
                ' An empty directory means the root.
                url_path_str = "/"
            End If
            Return url_host_str & url_path_str
        End Get
        Set(ByVal value As String)
            Dim hostname_str As String
            Dim path_str As String
            ' The value splits at its first slash, and the path keeps that slash. Setting
            ' "host/pub" puts "host" and "/pub" in the boxes, which the getter joins back to
            ' "host/pub". A value with no slash gets "/" as its path.
            Dim pos_int As Integer = InStr(value, "/")

            If pos_int > 0 Then
                hostname_str = Mid(value, 1, pos_int - 1)
                path_str = Mid(value, pos_int)
            Else
                hostname_str = value
                path_str = "/"
            End If

            TxtFtpHost.Text = hostname_str
            txtFtpDir.Text = path_str
        End Set
    End Property

    Private Sub start_connection()
        If Me.is_image_broadcast_enabled Or Me.is_audio_broadcast_enabled Then
            ' The flag is cleared on every start attempt that has media, before any server setting
            ' is copied.
            mReceivedServerEventREADY_bool = False
            With mServer_obj
                .FtpUser_str = Trim(txtFtpUser.Text)
                .FtpPassword_str = Trim(txtFtpPassword.Text)
                .FtpPassive_bool = chkOptFtpPassive.Checked
                .FtpRetryEnabled_bool = chkOptFtpRetryEnabled.Checked
                ' Val gives 0 for empty or non-numeric text, so a blank box sends zero.
                .FtpRetryDelay_int = Val(txtOptFtpRetryDelay.Text)
                .FtpUrl_str = Me.ftp_url()
                .SessionKey_str = Trim(txtSessionKey.Text)

                .SendImage_bool = is_image_broadcast_enabled()
                .ImageSpeed_int = Val(txtJpgSpeed.Text)
                .ImageQuality_int = Val(txtJpgQuality.Text)
                .ImageWidth_int = Val(txtJpgWidth.Text)
                .ImageHeight_int = Val(txtJpgHeight.Text)
                .ImageFolder_str = Trim(txtJpgFolder.Text)
                .RecurseImageFolder_bool = chkRecurseJpg.Checked
                .ImageTiming_int = Val(txtJpgTiming.Text)

                .AudioSource = mAudioSource_int
                .SendAudio_bool = is_audio_broadcast_enabled()
                .AudioSpeed_int = Val(txtMp3Speed.Text)
                .AudioFolder = Trim(txtMp3Folder.Text)
                .RecurseAudioFolder_bool = chkRecurseMp3.Checked
                ' With an empty device list, the live-audio device, input and level on mServer_obj
                ' are left as they were.
                If Me.cboLiveAudio.Items.Count > 0 Then
                    With CType(cboLiveAudio.SelectedItem, CCaptureDevice)
                        mServer_obj.LiveAudioDeviceNumber_int = .DeviceNumber
                        mServer_obj.LiveAudioInputNumber_int = .InputNumber
                        mServer_obj.LiveAudioInputLevel_int = trkInputLevel.Value
                    End With
                End If
                .AudioPlayback_bool = is_audio_playback_enabled()
                .AudioPlaybackLevel_int = trkPlaybackLevel.Value
                .AudioTiming_int = Val(txtMp3Timing.Text)

                ' StartServer runs only after every setting above has been assigned.
                .StartServer()

            End With
        Else
            ' With neither media enabled, nothing is started and only this message is shown.
            print_status("no media: check ""Audio Source"" and/or ""Send Images""")

        End If
    End Sub

    Private Sub print_status(ByVal line_str As String)
        If Len(line_str) > 0 Then
            ' Empty lines are ignored. Format "T" gives the long time pattern, and selecting the
            ' last item keeps the newest line in view.
            lstStatus.Items.Add(Format(Now, "T") & " " & line_str)
            lstStatus.SelectedIndex = lstStatus.Items.Count - 1
        End If
    End Sub

    Private Function is_session_encrypted() As Boolean
        ' A key of only whitespace counts as no encryption.
        Return (txtSessionKey.Text.Trim.Length > 0)
    End Function

    Private Function is_audio_broadcast_enabled() As Boolean
        Return (mAudioSource_int <> AudioSources.MUTE)
    End Function

    Private Function is_image_broadcast_enabled() As Boolean
        Return (chkJpg.Checked)
    End Function

    Private Function is_audio_playback_enabled() As Boolean
        ' The button's Tag holds the playback state and is converted from Object to Boolean on
        ' return.
        Return cmdPlayMp3.Tag
    End Function

    Private Function is_connected() As Boolean
        Return picOnline.Tag
    End Function

    Private Function is_recording() As Boolean
        Return cmdAudioRecord.Tag
    End Function

    Private ReadOnly Property transfer_in_progress() As Boolean
        Get
            ' A transfer counts as in progress exactly while the Stop command is enabled.
            Return mnuCommandStop.Enabled
        End Get
    End Property
End Class
