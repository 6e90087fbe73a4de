' Holds the main lyrics-editing form's state and its controls as fields of a designer-generated
' partial form class. The fields fall into groups: file and selection state, media player state
' and playback position, the lyrics catalog and metadata, enhanced preview and word-level timing
' state, current lyric-line bounds, auto sync and preview switches, waveform objects, and the
' menus, buttons, timers and text boxes. No field here has an initializer, so until other code
' assigns them every Boolean starts False, every number starts at zero and every object or string
' reference starts as Nothing.
Imports PVS.MediaPlayer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to this menu's events, and assigning a different menu
    ''' to the field moves those handlers to it, while assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents ctxRaw As ContextMenuStrip
    Friend WithEvents mnuRawClear As ToolStripMenuItem

    ''' <summary>
    ''' Public, so any code holding a reference to the form can read or change this flag and the
    ''' public fields after it without going through the form's own methods.
    ''' </summary>
    Public bDirtyFile As Boolean
    Public sSelectedTarget As String
    Public sSelectedFile As String
    Public sDisplayLanguage As String
    Public bMediaLocked As Boolean
    Public bMediaReady As Boolean
    Public bIsMediaPlaying As Boolean
    Public sSelectedMediaTarget As String
    Public myPlayer As Player
    Public iMediaDuration As Long
    Public iMediaCurrentMs As Long
    ''' <summary>
    ''' These four fields are Private, so only code of frmMain can reach them, and iPauseMark reads
    ''' zero until it is set.
    ''' </summary>
    Private bManualTransition As Boolean
    Private bPauseTrigger As Boolean
    Private bForceResume As Boolean
    Private iPauseMark As Long

    ''' <summary>
    ''' Stays Nothing until assigned, so using it before then raises a NullReferenceException.
    ''' </summary>
    Private _LyricsCatalog As SubtitleCatalog
    Public bPlayerReady As Boolean

    Private myMetadata As Metadata

    Public bWindowHistory As Boolean

    Private _LastEnhancedPreview As String
    ''' <summary>
    ''' A list of pairs rather than a Dictionary, so it keeps insertion order and allows the same
    ''' Integer key more than once; it is Nothing until created.
    ''' </summary>
    Private _EnhancedPreviewStates As List(Of KeyValuePair(Of Integer, String))
    Private _EnhancedPreviewLineIndex As Integer
    Public bWindowSync As Boolean
    Public myTimeline As lrcTimeline
    Private _HotLine As Integer
    Private _bTextChange As Boolean

    ''' <summary>
    ''' All four start at zero, so until they are assigned a zero-length span at the start and index
    ''' zero look the same as unset values.
    ''' </summary>
    Private _CurrentTextStart As Long
    Private _CurrentTextEnd As Long
    Private _CurrentLyricsIndex As Integer
    Private _LastLyricsIndex As Integer

    Private bAutoSync As Boolean
    Private bAutoPreview As Boolean
    ''' <summary>
    ''' Decimal holds speed factors such as 0.1 exactly, unlike Double; its default is zero rather
    ''' than 1 until assigned.
    ''' </summary>
    Private dMediaPlaybackSpeed As Decimal

    ''' <summary>
    ''' Stores word-level timestamps when enhanced format is enabled.
    ''' Key is line index (0-based), Value is list of WordTimestamp for that line.
    ''' </summary>
    Private _WordTimestamps As Dictionary(Of Integer, List(Of WordTimestamp))

    ''' <summary>
    ''' Indicates whether enhanced word-level sync mode is active.
    ''' </summary>
    Private _IsEnhancedMode As Boolean

    ''' <summary>
    ''' Both waveform fields are WithEvents, so Handles clauses fire for whichever objects they
    ''' hold, and neither object exists until assigned.
    ''' </summary>
    Friend WithEvents _waveformGenerator As WaveformGenerator
    Friend WithEvents _waveformRenderer As WaveformRenderer

    Private MetaToolTip As ToolTip

    ''' <summary>
    ''' Designer container; the Friend WithEvents fields from here down are the form's controls,
    ''' reachable by any code in the same assembly.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdPreviewColor As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtPosition As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileRevert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblMetaInfo As System.Windows.Forms.Label
    Friend WithEvents lnkProperties As System.Windows.Forms.LinkLabel
    Friend WithEvents ImageList32 As System.Windows.Forms.ImageList
    Friend WithEvents mnuFileOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents picGraph As System.Windows.Forms.PictureBox
    Friend WithEvents trackProgress As System.Windows.Forms.TrackBar
    Friend WithEvents pnlMediaGraph As System.Windows.Forms.Panel
    ''' <summary>
    ''' MediaTimer and tmrLyrics are Windows Forms timers, so their Tick events run on the UI thread
    ''' and can update these controls directly.
    ''' </summary>
    Friend WithEvents MediaTimer As System.Windows.Forms.Timer
    Friend WithEvents chkAutoSync As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoPreview As System.Windows.Forms.CheckBox
    Friend WithEvents txtPosition2 As System.Windows.Forms.TextBox
    Friend WithEvents tmrLyrics As System.Windows.Forms.Timer
    Friend WithEvents ImageList20 As System.Windows.Forms.ImageList
    Friend WithEvents pnlMediaControls As System.Windows.Forms.Panel
    Friend WithEvents btMediaPlay As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btMediaStop As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btMediaPause As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblMediaFile As System.Windows.Forms.LinkLabel
    Friend WithEvents btPauseHot As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btPlayHot As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btMediaNext As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btMediaBack As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btMediaRestart As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cbMediaSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents lblSpeed As System.Windows.Forms.Label
    Friend WithEvents pnlInput As System.Windows.Forms.Panel
    Friend WithEvents lblTimeEnd As System.Windows.Forms.Label
    Friend WithEvents txtTimeEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeStart As System.Windows.Forms.Label
    Friend WithEvents txtTimeStart As System.Windows.Forms.TextBox
    Friend WithEvents cmdPreview As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdSetLineTime As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdApply As Infragistics.Win.Misc.UltraButton
    ''' <summary>
    ''' A RichTextBox rather than the plain TextBox used for the time fields, so the input text can
    ''' carry formatting.
    ''' </summary>
    Friend WithEvents txtInput As System.Windows.Forms.RichTextBox
    Friend WithEvents cmLyrics As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmLyricsAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmLyricsRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmLyricsDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmLyricsSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmLyricsCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditRenameLine As ToolStripMenuItem
    Friend WithEvents mnuEditCopy As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents mnuEditDelete As ToolStripMenuItem
    Friend WithEvents mnuEditMergePrev As ToolStripMenuItem
    Friend WithEvents mnuEditMergeNext As ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorPreferences As ToolStripSeparator
    Friend WithEvents mnuEditPreferences As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents mnuSync As ToolStripMenuItem
    Friend WithEvents mnuSyncAdjustTimes As ToolStripMenuItem
    Friend WithEvents lblPosition As Label
    Friend WithEvents pnlOutput As Panel
    Friend WithEvents mnuOnline As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents mnuOnlineGenerate As ToolStripMenuItem
    Friend WithEvents mnuOnlineSubtitle As ToolStripMenuItem

End Class
