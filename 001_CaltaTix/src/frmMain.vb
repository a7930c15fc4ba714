' Declares the main window's designer half. The constructor builds the controls, and Dispose
' releases the designer's component container. The fields declare the menu, toolbar, clock, meter,
' audio-level, recording and FTP controls. The constants hold the help links, the audio and image
' bandwidth limits, and the registry names. The state fields track the audio source, the custom
' settings location, suppression of the preset-change handler, receipt of the server's READY event
' and a CManage instance.
#Region "Imports"

Imports System.IO                           ' For file management

Imports System.Text                         ' For string builder
Imports System.Threading                    ' For threads
Imports System.Web                          ' For url encoding

Imports Microsoft.Win32                     ' For registry access


#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent has to run first because it creates the controls held in the fields
    ''' below; until it runs, those fields are Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, so the managed components are
        ' released then and not from the finalizer; components stays Nothing when no designer
        ' component needed the container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not components existed, so the form and its child controls
        ' are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach event handlers to these fields; assigning a new
    ''' object to a field moves those handlers onto the new object.
    ''' </summary>
    Friend WithEvents mnuCommandSrvManagement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpWebHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpWebFAQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdOpenSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdSaveSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdStartStream As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdStopStream As System.Windows.Forms.ToolStripButton
    Friend WithEvents cboPreset As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ImageMeter As KA.Audio.VuMeter
    Friend WithEvents VuRight As KA.Audio.VuMeter
    Friend WithEvents VuLeft As KA.Audio.VuMeter
    Friend WithEvents ClockLocal As CaltaTix.Clock
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can update the clock
    ''' controls directly without marshalling.
    ''' </summary>
    Friend WithEvents timClocks As System.Windows.Forms.Timer
    Friend WithEvents ClockTimer As CaltaTix.Clock
    Friend WithEvents ClockXmit As CaltaTix.Clock
    Friend WithEvents cmdTimerReset As System.Windows.Forms.Button
    Friend WithEvents cmdTimerStartStop As System.Windows.Forms.Button
    Friend WithEvents cmdXmitReset As System.Windows.Forms.Button
    Friend WithEvents cboAudioSource As System.Windows.Forms.ComboBox
    Friend WithEvents grpAudioLevels As System.Windows.Forms.GroupBox
    Friend WithEvents grpAudioSrcLive As System.Windows.Forms.GroupBox
    Friend WithEvents grpAudioSrcFiles As System.Windows.Forms.GroupBox
    Friend WithEvents txtPlaybackLevel As CaltaTix.NumericTextBox
    Friend WithEvents txtInputLevel As CaltaTix.NumericTextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents grpAudioRecord As System.Windows.Forms.GroupBox
    Friend WithEvents txtAudioRecordFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdAudioRecordFolder As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents cmdAudioRecord As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents clockAudioRecord As CaltaTix.Clock
    Friend WithEvents trkInputLevel As System.Windows.Forms.TrackBar
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents grpImgSrcFiles As System.Windows.Forms.GroupBox
    Friend WithEvents txtFtpDir As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents TxtFtpHost As System.Windows.Forms.TextBox

#Region "Constants"

    Const FAQ_URL As String = "http://www.vendorsite.example/en/faq/"
    Const HELP_URL As String = "http://www.vendorsite.example/en/help/"

    ' Note, a value of 25 yields a "Param 8 JPGSIZ is too high" scold
    Const MIN_AUDIO_BANDWIDTH As Integer = 18   ' The minimum audio bandwidth allowed (correspond to minimum size for

    ''' <summary>
    ''' Together with MIN_AUDIO_BANDWIDTH, this sets the lower and upper bounds for the audio
    ''' bandwidth, which gives a span of 18 to 192.
    ''' </summary>
    Const MAX_AUDIO_BANDWIDTH As Integer = 192  ' The max audio bandwidth allowed
    Const MIN_JPG_BANDWIDTH As Integer = 1      ' The minimum images bandwidth (this value is never modified by the server)

    ''' <summary>
    ''' These three strings are the application name, section and key names for the registry; any
    ''' change to one of them means a different entry is read and written.
    ''' </summary>
    Const REG_KEY_APPNAME As String = "BS-Server"
    Const REG_KEY_SECTION As String = "state"
    Const REG_KEY_INSTALLCODE As String = "A10"

#End Region

#Region "Attributes"

    ''' <summary>
    ''' The field is typed as the AudioSources enum even though its suffix says _int.
    ''' </summary>
    Dim mAudioSource_int As AudioSources

    Private mCustomSettingsFolder_str As String                                         ' Folder containing settings files

    Private mCustomSettingsFile_str As String                                           ' Custom settings file
    ''' <summary>
    ''' The flag needs to go back to False after the programmatic change, because a flag that stays
    ''' True would also cover later selections made by the user.
    ''' </summary>
    Private mIgnoreCboPreset_SelectedIndexChanged_bool As Boolean = False               ' Set this to true when we're changing preset programatically

    ''' <summary>
    ''' It starts as False, meaning the server's READY event has not arrived yet.
    ''' </summary>
    Private mReceivedServerEventREADY_bool As Boolean = False

    Private mManager_obj As CManage ' Used to detect online train


#End Region
End Class
