''' <summary>
''' Contract for a codec that takes CDemux.Packet values through Input and gives packets back
''' through Output, with start and stop calls, error, queue and playback status properties, and a
''' CodecEvent notification.
''' </summary>
Interface ICodec

  Event CodecEvent(ByVal id_event_int As CDemux.CodecEvents, ByVal text_str As String)

#Region "Public Methods"
  Sub StartCodec()
  Sub StopCodec()
  Function Input(ByVal packet_struct As CDemux.Packet) As Boolean
  Function Output() As CDemux.Packet
#End Region

#Region "Public Properties"
  ReadOnly Property ErrorCode() As Integer
  ReadOnly Property ErrorStr() As String
  ReadOnly Property QueueCount() As Integer
  ReadOnly Property PlaybackBufferLevel() As Single
  Property PlaybackPaused() As Boolean
#End Region

End Interface
