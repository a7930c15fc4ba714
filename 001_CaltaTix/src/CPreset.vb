Option Explicit On
Option Strict On

Imports System.IO

Friend Class CPreset

#Region " Private constants "

	''' <summary>
	''' Equal to the JPEG quality and width stored in the audio-only rows (indexes 4-7) of the
	''' quick-preset tables below.
	''' </summary>
	Private Const MIN_JPG_QUALITY As Integer = 30
	Private Const MIN_JPG_WIDTH As Integer = 64

#End Region

#Region " Public constants "
	''' <summary>
	''' One-based preset number. LoadPreset subtracts one, so 7 reads table index 6, the row
	''' labelled "Audio only, MQ (48 Kbps)".
	''' </summary>
	Public Const DEFAULT_PRESET As Integer = 7

	''' <summary>
	''' CUSTOM is 0, which is what FindPreset returns when no table row matches. NETWORK_CABLE takes
	''' the number of DEFAULT_PRESET.
	''' </summary>
	Public Enum PresetLabelsEnum As Integer
		CUSTOM = 0
		NETWORK_CABLE = DEFAULT_PRESET
	End Enum
#End Region

#Region " Public shared variables "
  Public Shared Trace_obj As New TraceSwitch("CPreset", "CPreset")
	''' <summary>
	''' Entry i labels table index i, which is preset number i + 1. The Kbps figure is the JPEG
	''' speed plus the MP3 speed of that row: 240 + 128 = 368 for the first and 0 + 48 = 48 for
	''' index 6. The last label, "Custom settings", has no table row, so LoadPreset returns False
	''' for its number 13.
	''' </summary>
	Public Shared PresetLabels() As String = {
  	"Audio + images, SHQ (368 Kbps)",
	  "Audio + images, HQ (216 Kbps)",
  	"Audio + images, MQ (96 Kbps)",
	  "Audio + images, LQ (54 Kbps)",
  	"Audio only, SHQ (128 Kbps)",
	  "Audio only, HQ (96 Kbps)",
  	"Audio only, MQ (48 Kbps)",
	  "Audio only, LQ (24 Kbps)",
  	"Images only, SHQ (240 Kbps)",
	  "Images only, HQ (120 Kbps)",
  	"Images only, MQ (64 Kbps)",
	  "Images only, LQ (30 Kbps)",
  	"Custom settings"}
#End Region

#Region " Private variables "

  'BroadcastSender section
  Private mUrl_str As String = ""
  Private mFtpUser_str As String = ""
	Private mFtpPassword_str As String = ""
  Private mFtpPassiveMode_bool As Boolean
  Private mFtpRetryEnabled_bool As Boolean
  Private mFtpRetryDelay_int As Integer
  Private mSessionKey_str As String = ""

  'Jpg parameters
	Private mJpg_bool As Boolean
  Private mRecurseJpg_bool As Boolean
  Private mJpgSpeed_int As Integer
  Private mJpgFolder_str As String = ""
  Private mJpgTiming_sng As Single
	Private mJpgQuality_int As Integer
	Private mJpgWidth_int As Integer
	Private mJpgHeight_int As Integer
  Private mJpgDisplay_bool As Boolean

  'Audio parameters
  Private mAudio_bool As Boolean
  Private mAudioSource_int As Integer
  Private mAudioRecordFolder_str As String = ""
  Private mRecurseMp3_bool As Boolean
  Private mMp3Speed_int As Integer
  Private mMp3Folder_str As String = ""
  Private mMp3Timing_sng As Single
  Private mMp3SamplingRate_int As Integer
  Private mMp3Bitrate_int As Integer
  Private mMp3Playback_bool As Boolean
  Private mMp3Volume_int As Integer

  'Live audio input parameters
  Private mLiveAudioInputDevice_str As String
  Private mLiveAudioInputLevel_int As Integer

  'Page descriptor parameters
  Private mIdxPage_str As String = ""
  Private mIdxTitle_str As String = ""
  Private mIdxDescription_str As String = ""
  Private mIdxImage_str As String = ""
  Private mIdxKeywords_str As String = ""

  'Management parameters
  Private mManagementEnabled_bool As Boolean
  Private mManagementUrl_str As String = ""
  Private mManagementPasswd_str As String = ""
  Private mMaxConn_int As Integer

  'Quick presets
  Private mJpgTimingPresets_int() As Integer = {6, 6, 7, 7, 5, 5, 5, 5, 6, 6, 7, 7}
  Private mJpgQualityPresets_int() As Integer = {75, 60, 85, 40, 30, 30, 30, 30, 75, 60, 85, 40}
  Private mJpgWidthPresets_int() As Integer = {800, 640, 400, 350, 64, 64, 64, 64, 800, 640, 400, 350}
  ''' <summary>
  ''' A JPEG speed of 0 marks a row without images. For such rows FindPreset does not compare width
  ''' or quality.
  ''' </summary>
  Private mJpgSpeedPresets_int() As Integer = {240, 120, 64, 30, 0, 0, 0, 0, 240, 120, 64, 30}
  ''' <summary>
  ''' An MP3 speed of 0 marks the image-only rows 8-11. LoadPreset still passes that 0 to the codec
  ''' helper.
  ''' </summary>
  Private mMp3SpeedPresets_int() As Integer = {128, 96, 32, 24, 128, 96, 48, 24, 0, 0, 0, 0}
#End Region

#Region " Public fields "

  '#### Broadcastsender section ####

  Public Property Url() As String
    Get
      Return (mUrl_str)
    End Get
    Set(ByVal Value As String)
      ' Every string setter trims surrounding whitespace. OpenSettings assigns the fields
      ' directly, so values loaded from the settings file are stored untrimmed.
      mUrl_str = Trim(Value)
    End Set
  End Property 'Url

  Public Property FtpUser() As String
    Get
      Return (mFtpUser_str)
    End Get
    Set(ByVal Value As String)
      mFtpUser_str = Trim(Value)
    End Set
  End Property 'FtpUser

  Public Property FtpPassword() As String
    Get
      Return (mFtpPassword_str)
    End Get
    Set(ByVal Value As String)
      ' The password is trimmed like every other string, so leading or trailing spaces in it are
      ' not kept.
      mFtpPassword_str = Trim(Value)
    End Set
  End Property 'FtpPassword

  Public Property FtpPassiveMode() As Boolean
    Get
      Return (mFtpPassiveMode_bool)
    End Get
    Set(ByVal Value As Boolean)
      mFtpPassiveMode_bool = Value
    End Set
  End Property

  Public Property FtpRetryEnabled() As Boolean
    Get
      Return (mFtpRetryEnabled_bool)
    End Get
    Set(ByVal Value As Boolean)
      mFtpRetryEnabled_bool = Value
    End Set
  End Property

  Public Property FtpRetryDelay() As Integer
    Get
      Return (mFtpRetryDelay_int)
    End Get
    Set(ByVal Value As Integer)
      ' Numeric setters store the value exactly as given, with no range check.
      mFtpRetryDelay_int = Value
    End Set
  End Property

  Public Property SessionKey() As String
    Get
      Return (mSessionKey_str)
    End Get
    Set(ByVal Value As String)
      mSessionKey_str = Trim(Value)
    End Set
  End Property 'SessionKey

	'#### JPG section ####

  Public Property Jpg() As Boolean
    Get
      Return (mJpg_bool)
    End Get
    Set(ByVal Value As Boolean)
      mJpg_bool = Value
    End Set
  End Property 'Jpg

	Public Property RecurseJpg() As Boolean
		Get
			Return (mRecurseJpg_bool)
		End Get
		Set(ByVal Value As Boolean)
			mRecurseJpg_bool = Value
		End Set
	End Property 'RecurseJpg

	Public Property JpgSpeed() As Integer
		Get
			Return (mJpgSpeed_int)
		End Get
		Set(ByVal Value As Integer)
			mJpgSpeed_int = Value
		End Set
	End Property 'JpgSpeed

	Public Property JpgFolder() As String
		Get
			Return (mJpgFolder_str)
		End Get
		Set(ByVal Value As String)
			mJpgFolder_str = Trim(Value)
		End Set
	End Property 'JpgFolder

	Public Property JpgTiming() As Single
		Get
			Return (mJpgTiming_sng)
		End Get
		Set(ByVal Value As Single)
			mJpgTiming_sng = Value
		End Set
	End Property 'JpgTiming

	Public Property JpgQuality() As Integer
		Get
			Return (mJpgQuality_int)
		End Get
		Set(ByVal Value As Integer)
			mJpgQuality_int = Value
		End Set
	End Property 'JpgQuality

	Public Property JpgWidth() As Integer
		Get
			Return (mJpgWidth_int)
		End Get
		Set(ByVal Value As Integer)
			mJpgWidth_int = Value
		End Set
	End Property 'JpgWidth

	Public Property JpgHeight() As Integer
		Get
			Return (mJpgHeight_int)
		End Get
		Set(ByVal Value As Integer)
			' Setting the height here is independent of the width. Only LoadPreset derives one
			' from the other.
			mJpgHeight_int = Value
		End Set
	End Property 'JpgHeight

  Public Property JpgDisplay() As Boolean
    Get
      Return (mJpgDisplay_bool)
    End Get
    Set(ByVal Value As Boolean)
      mJpgDisplay_bool = Value
    End Set
  End Property 'JpgDisplay

	'#### Audio section ####

  Public Property Audio() As Boolean
    Get
      Return (mAudio_bool)
    End Get
    Set(ByVal Value As Boolean)
      mAudio_bool = Value
    End Set
  End Property 'Audio

  Public Property AudioSource() As Integer
    Get
      Return (mAudioSource_int)
    End Get
    Set(ByVal Value As Integer)
      mAudioSource_int = Value
    End Set
  End Property 'AudioSource

  Public Property AudioRecordFolder() As String
    Get
      Return (mAudioRecordFolder_str)
    End Get
    Set(ByVal Value As String)
      mAudioRecordFolder_str = Trim(Value)
    End Set
  End Property 'AudioRecordFolder

  Public Property RecurseMp3() As Boolean
    Get
      Return (mRecurseMp3_bool)
    End Get
    Set(ByVal Value As Boolean)
      mRecurseMp3_bool = Value
    End Set
  End Property 'RecurseMp3

  Public Property Mp3Speed() As Integer
    Get
      Return (mMp3Speed_int)
    End Get
    Set(ByVal Value As Integer)
      mMp3Speed_int = Value
    End Set
  End Property 'Mp3Speed

  Public Property Mp3Folder() As String
    Get
      Return (mMp3Folder_str)
    End Get
    Set(ByVal Value As String)
      mMp3Folder_str = Trim(Value)
    End Set
  End Property 'Mp3Folder

  Public Property Mp3Timing() As Single
    Get
      Return (mMp3Timing_sng)
    End Get
    Set(ByVal Value As Single)
      mMp3Timing_sng = Value
    End Set
  End Property 'Mp3Timing

  Public Property Mp3SamplingRate() As Integer
    Get
      Return (mMp3SamplingRate_int)
    End Get
    Set(ByVal Value As Integer)
      mMp3SamplingRate_int = Value
    End Set
  End Property 'Mp3SamplingRate

  Public Property Mp3Bitrate() As Integer
    Get
      Return (mMp3Bitrate_int)
    End Get
    Set(ByVal Value As Integer)
      mMp3Bitrate_int = Value
    End Set
  End Property 'Mp3Bitrate

  Public Property Mp3Playback() As Boolean
    Get
      Return (mMp3Playback_bool)
    End Get
    Set(ByVal Value As Boolean)
      mMp3Playback_bool = Value
    End Set
  End Property 'Mp3Playback

  Public Property Mp3Volume() As Integer
    Get
      Return (mMp3Volume_int)
    End Get
    Set(ByVal Value As Integer)
      mMp3Volume_int = Value
    End Set
  End Property 'Mp3Volume

  '#### Live audio input section
  Public Property LiveAudioInputDevice() As String
    Get
      ' Unlike the other string fields, this one starts as Nothing, so the getter returns Nothing
      ' until a value is set or loaded. The setter stores Trim's result, and Trim turns Nothing
      ' into an empty string.
      Return (mLiveAudioInputDevice_str)
    End Get
    Set(ByVal Value As String)
      mLiveAudioInputDevice_str = Trim(Value)
    End Set
  End Property 'LiveAudioInputDevice
  Public Property LiveAudioInputLevel() As Integer
    Get
      Return (mLiveAudioInputLevel_int)
    End Get
    Set(ByVal Value As Integer)
      mLiveAudioInputLevel_int = Value
    End Set
  End Property 'LiveAudioInputLevel

	'#### Page descriptor section ####

  Public Property IdxPage() As String
    Get
      Return (mIdxPage_str)
    End Get
    Set(ByVal Value As String)
      mIdxPage_str = Trim(Value)
    End Set
  End Property 'IdxPage

  Public Property IdxTitle() As String
    Get
      Return (mIdxTitle_str)
    End Get
    Set(ByVal Value As String)
      mIdxTitle_str = Trim(Value)
    End Set
  End Property 'IdxTitle

  Public Property IdxDescription() As String
    Get
      Return (mIdxDescription_str)
    End Get
    Set(ByVal Value As String)
      mIdxDescription_str = Trim(Value)
    End Set
  End Property 'IdxDescription

  Public Property IdxImage() As String
    Get
      Return (mIdxImage_str)
    End Get
    Set(ByVal Value As String)
      mIdxImage_str = Trim(Value)
    End Set
  End Property 'IdxImage

  Public Property IdxKeywords() As String
    Get
      Return (mIdxKeywords_str)
    End Get
    Set(ByVal Value As String)
      mIdxKeywords_str = Trim(Value)
    End Set
  End Property 'IdxKeywords

	'#### Management section ####

  Public Property ManagementEnabled() As Boolean
    Get
			Return (mManagementEnabled_bool)
    End Get
    Set(ByVal Value As Boolean)
			mManagementEnabled_bool = Value
    End Set
  End Property 'ManagementEnabled

  Public Property ManagementUrl() As String
    Get
      Return (mManagementUrl_str)
    End Get
    Set(ByVal Value As String)
      mManagementUrl_str = Trim(Value)
    End Set
  End Property 'Management Url

  Public Property ManagementPasswd() As String
    Get
      Return (mManagementPasswd_str)
    End Get
    Set(ByVal Value As String)
      mManagementPasswd_str = Trim(Value)
    End Set
  End Property 'ManagementPasswd

	'#### Server section ####

	Public Property MaxConn() As Integer
		Get
			Return (mMaxConn_int)
		End Get
		Set(ByVal Value As Integer)
			mMaxConn_int = Value
		End Set
	End Property 'MaxConn

#End Region

#Region " Public methods "

	'------- LoadPreset ---------------------------------------------------------
	Public Function LoadPreset(ByVal preset_int As Integer) As Boolean

		' Converts the one-based preset number to a table index. Preset 0 (CUSTOM), negative
		' numbers and anything above 12 fall outside the range, and the function then returns
		' False without changing any field.
		preset_int = preset_int - 1
		If preset_int >= 0 And preset_int < mJpgSpeedPresets_int.Length Then

			' Images are on for rows 0-3 and 8-11, matching the label groups. Preset 7 (index 6)
			' therefore turns images off.
			mJpg_bool = preset_int <= 3 Or preset_int >= 8
			mJpgSpeed_int = mJpgSpeedPresets_int(preset_int)
			mJpgTiming_sng = mJpgTimingPresets_int(preset_int)
			mJpgQuality_int = mJpgQualityPresets_int(preset_int)
			mJpgWidth_int = mJpgWidthPresets_int(preset_int)
			' The height is three quarters of the width, truncated by Int. A width of 800 gives
			' 600, and 350 gives 262.5, which becomes 262.
			mJpgHeight_int = CInt(Int(mJpgWidth_int * 0.75))

			' Audio is on for rows 0-7, which are the combined and audio-only groups.
			mAudio_bool = preset_int <= 7
			mMp3Speed_int = mMp3SpeedPresets_int(preset_int)
			' Sampling rate and bitrate are derived from the MP3 speed. Only the fields in this
			' block change, so folder, FTP, page and management settings survive a preset switch.
			mMp3SamplingRate_int = CodecVorbis.ComputeSamplingRate(mMp3Speed_int)
			mMp3Bitrate_int = CodecVorbis.ComputeBitRate(mMp3Speed_int)

			Return True
		End If
		Return False

	End Function 'LoadPreset

	'------- FindPreset ---------------------------------------------------------
	Public Function FindPreset(ByVal mp3speed_int As Integer, _
		ByVal jpgspeed_int As Integer, _
		ByVal jpgwidth_int As Integer, _
		ByVal jpgquality_int As Integer) _
		As Integer

		' Returns the one-based number of the first row that matches the arguments, or 0 (CUSTOM)
		' when no row does. JPEG timing plays no part in the match.
		Dim found_int As Integer = 0
		Dim foundMp3_bool, foundJpg_bool As Boolean
		Dim i As Integer

		i = 0
		While found_int = 0 And i <= UBound(mMp3SpeedPresets_int)
			foundMp3_bool = (mMp3SpeedPresets_int(i) = mp3speed_int)
			If mJpgSpeedPresets_int(i) = jpgspeed_int Then
				' Rows with JPEG speed 0 carry no images, so width and quality count as matched.
				' FindPreset(48, 0, 123, 99) therefore matches index 6 and returns 7.
				If mJpgSpeedPresets_int(i) = 0 Then
					foundJpg_bool = True
				Else
					' Rows with images must also agree on width and quality. FindPreset(96, 120,
					' 640, 60) matches index 1 and returns 2, while quality 61 gives 0.
					foundJpg_bool = (mJpgWidthPresets_int(i) = jpgwidth_int And mJpgQualityPresets_int(i) = jpgquality_int)
				End If
			Else
				foundJpg_bool = False
			End If
			' The loop condition stops as soon as found_int is non-zero, so the first matching row
			' wins. The index only advances on a miss.
			If foundMp3_bool And foundJpg_bool Then
				found_int = i + 1
			Else
				i += 1
			End If
		End While

		Return found_int

	End Function 'FindPreset

	'------- OpenSettings -------------------------------------------------------
	Public Function OpenSettings(Optional ByVal path_str As String = "") As Boolean

		' This value is overwritten by the result of Load. When Load reports failure, every field
		' keeps its previous value.
		OpenSettings = True
		With New CSettings(True)

			' An empty path leaves CSettings on its default location. SaveSettings applies the
			' same rule, so both calls address one file when given the same argument.
			If Len(path_str) > 0 Then
				.Path = path_str
			End If 'If Len

			OpenSettings = .Load()
			If OpenSettings Then
				' The key names, including the chk and trk prefixes, must stay identical to those
				' written by SaveSettings, or a value written on save will not be read back on
				' load.
				mUrl_str = .Key("Url")
				mFtpUser_str = .Key("FtpUser")
				mFtpPassword_str = .Key("FtpPassword")
        mFtpPassiveMode_bool = StrToBool(.Key("FtpPassiveMode"))
        mFtpRetryEnabled_bool = StrToBool(.Key("FtpRetryEnabled"))
        ' Val reads the leading number of the text and gives 0 when there is none. CInt then
        ' rounds it and throws OverflowException for a number outside the Integer range.
        mFtpRetryDelay_int = CInt(Val(.Key("FtpRetryDelay")))
				mSessionKey_str = .Key("SessionKey")

				mJpg_bool = StrToBool(.Key("chkJpg"))
				mRecurseJpg_bool = StrToBool(.Key("chkRecurseJpg"))
        mJpgSpeed_int = CInt(Val(.Key("JpgSpeed")))
				mJpgFolder_str = .Key("JpgFolder")
				' Val always expects a period as the decimal separator, which is what Str writes.
				' A timing such as 2.5 therefore reads back the same whatever the system culture.
				mJpgTiming_sng = CSng(Val(.Key("JpgTiming")))
				mJpgQuality_int = CInt(Val(.Key("JpgQuality")))
				mJpgWidth_int = CInt(Val(.Key("JpgWidth")))
				mJpgHeight_int = CInt(Val(.Key("JpgHeight")))
				mJpgDisplay_bool = StrToBool(.Key("chkDisplayJpg"))

        mAudioSource_int = CInt(Val(.Key("AudioSource")))
				mAudioRecordFolder_str = .Key("AudioRecordFolder")
				mRecurseMp3_bool = StrToBool(.Key("chkRecurseMp3"))
        mMp3Speed_int = CInt(Val(.Key("Mp3Speed")))
				mMp3Folder_str = .Key("Mp3Folder")
        mMp3Timing_sng = CSng(Val(.Key("Mp3Timing")))
        mMp3SamplingRate_int = CInt(Val(.Key("Mp3SamplingRate")))
        mMp3Bitrate_int = CInt(Val(.Key("Mp3Bitrate")))
				mMp3Playback_bool = StrToBool(.Key("chkPlayMp3"))
        mMp3Volume_int = CInt(Val(.Key("trkVolume")))

        ' Text read from the settings file is stored as it stands, so a device name saved with
        ' surrounding spaces keeps them here.
        mLiveAudioInputDevice_str = .Key("LiveAudioInputDevice")
        mLiveAudioInputLevel_int = CInt(Val(.Key("LiveAudioInputLevel")))

        mIdxPage_str = .Key("IdxPage")
        mIdxTitle_str = .Key("IdxTitle")
        mIdxDescription_str = .Key("IdxDescription")
        mIdxImage_str = .Key("IdxImage")
        mIdxKeywords_str = .Key("IdxKeywords")

        mManagementEnabled_bool = StrToBool(.Key("ManagementEnabled"))
        mManagementUrl_str = .Key("ManagementUrl")
        mManagementPasswd_str = .Key("ManagementPasswd")

        mMaxConn_int = CInt(Val(.Key("MaxConn")))

      End If
    End With
  End Function 'OpenSettings

  '------- SaveSettings -------------------------------------------------------
  Public Function SaveSettings(Optional ByVal path_str As String = "") As Boolean

    With New CSettings(True)

      ' Each field that OpenSettings reads is written under the same key, so a save followed by a
      ' load restores those values.
      .Key("Url") = mUrl_str
      .Key("FtpUser") = mFtpUser_str
      .Key("FtpPassword") = mFtpPassword_str
      .Key("FtpPassiveMode") = BoolToStr(mFtpPassiveMode_bool)
      .Key("FtpRetryEnabled") = BoolToStr(mFtpRetryEnabled_bool)
      ' Str puts a leading space before non-negative numbers, so 5 becomes " 5". Val skips that
      ' space when loading, so the pair round-trips.
      .Key("FtpRetryDelay") = Str(mFtpRetryDelay_int)
      .Key("SessionKey") = mSessionKey_str

      .Key("chkJpg") = BoolToStr(mJpg_bool)
      .Key("chkRecurseJpg") = BoolToStr(mRecurseJpg_bool)
      .Key("JpgSpeed") = Str(mJpgSpeed_int)
      .Key("JpgFolder") = mJpgFolder_str
      ' Str writes the Single timing with a period as the decimal separator, matching what Val
      ' parses in OpenSettings.
      .Key("JpgTiming") = Str(mJpgTiming_sng)
      .Key("JpgQuality") = Str(mJpgQuality_int)
      .Key("JpgWidth") = Str(mJpgWidth_int)
      .Key("JpgHeight") = Str(mJpgHeight_int)
      .Key("chkDisplayJpg") = BoolToStr(mJpgDisplay_bool)

      .Key("AudioSource") = Str(mAudioSource_int)
      .Key("AudioRecordFolder") = mAudioRecordFolder_str
      .Key("chkRecurseMp3") = BoolToStr(mRecurseMp3_bool)
      .Key("Mp3Speed") = Str(mMp3Speed_int)
      .Key("Mp3Folder") = mMp3Folder_str
      .Key("Mp3Timing") = Str(mMp3Timing_sng)
      .Key("Mp3SamplingRate") = Str(mMp3SamplingRate_int)
      .Key("Mp3Bitrate") = Str(mMp3Bitrate_int)
      .Key("chkPlayMp3") = BoolToStr(mMp3Playback_bool)
      .Key("trkVolume") = Str(mMp3Volume_int)

      .Key("LiveAudioInputDevice") = mLiveAudioInputDevice_str
      .Key("LiveAudioInputLevel") = Str(mLiveAudioInputLevel_int)

      .Key("IdxPage") = mIdxPage_str
      .Key("IdxTitle") = mIdxTitle_str
      .Key("IdxDescription") = mIdxDescription_str
      .Key("IdxImage") = mIdxImage_str
      .Key("IdxKeywords") = mIdxKeywords_str

      .Key("ManagementEnabled") = BoolToStr(mManagementEnabled_bool)
      .Key("ManagementUrl") = mManagementUrl_str
      .Key("ManagementPasswd") = mManagementPasswd_str

      .Key("MaxConn") = Str(mMaxConn_int)

      ' The path is applied only when non-empty, as in OpenSettings. It is set before Save, which
      ' decides where the keys go.
      If Len(path_str) > 0 Then
        .Path = path_str
      End If 'If Len

      Return .Save()
    End With
  End Function 'SaveSettings

  '------- BoolToStr ----------------------------------------------------------
  Private Function BoolToStr(ByVal value_bool As Boolean) As String
    ' Booleans are stored as the text "1" or "0".
    Return CStr(IIf(value_bool, "1", "0"))
  End Function

  '------- StrToBool ----------------------------------------------------------
  Private Function StrToBool(ByVal value_str As String) As Boolean
    ' Only the exact text "1" reads as True. "0", an empty value, " 1" or "True" all give False.
    Return (value_str = "1")
  End Function

#End Region

End Class 'CPreset
