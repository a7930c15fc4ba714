' Queues byte blocks written by Input and drains them in chunks of any size through Output, which
' remembers how far it got into the current block between calls. Length counts bytes queued but
' not yet read out, and Clear discards both the queue and the partly read block.
Option Strict On

Friend Class CStreamBuffer


    ''' <summary>
    ''' length_int may be shorter than data_byt; only that many leading bytes are ever copied out.
    ''' </summary>
    Private Structure BlockByte

        Dim data_byt() As Byte
        Dim length_int As Integer
    End Structure
    Private mBlocks_obj As New Queue
    Private mLength_int As Integer
    Private mCleared_bool As Boolean


    Public Shared Trace_obj As New TraceSwitch("CStreamBuffer", "CStreamBuffer")    ' trace switch for this class

    ' ---------------------------------------
    '   public properties
    ' ---------------------------------------
    Public ReadOnly Property Length() As Integer
        Get
            Return mLength_int
        End Get
    End Property


    ' ---------------------------------------
    '   public methods
    ' ---------------------------------------
    Public Sub Clear()
        ' The block that Output was part way through goes too.
        SyncLock mBlocks_obj
            mBlocks_obj.Clear()
            mLength_int = 0
            mCleared_bool = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' The array itself is queued, not a copy, so the caller must not reuse it until Output has
    ''' read it. A length of -1 means the whole array. A resulting length of zero or below, such as
    ''' -2 or an empty array, is refused with False.
    ''' </summary>
    Public Function Input(ByVal data_byt() As Byte, _
                            Optional ByVal length_int As Integer = -1) As Boolean

        Dim operation As Boolean = False    ' operation outcome

        Dim b As New BlockByte

        b.length_int = CInt(IIf(length_int = -1, data_byt.Length, length_int))

        If b.length_int > 0 Then

            b.data_byt = data_byt

            SyncLock mBlocks_obj
                mBlocks_obj.Enqueue(b)
                Threading.Interlocked.Add(mLength_int, b.length_int)
            End SyncLock

            operation = True

        End If

        Return operation

    End Function

    ''' <summary>
    ''' Copies up to max_bytes_int bytes into out_data_byt starting at index 0 and returns the
    ''' count, which is smaller only when the queue runs out. With blocks of 5 and 3 bytes queued,
    ''' Output(6) takes 5 and then 1 and leaves offset_int at 1. A second Output(6) returns the
    ''' remaining 2, and Length goes 8, 2, 0.
    ''' </summary>
    Public Function Output(ByVal max_bytes_int As Integer, ByVal out_data_byt() As Byte) As Integer

        Dim length_int As Integer = 0

        ' Static locals in an instance method live as long as this instance, carrying the partly
        ' read block across calls.
        Static b As BlockByte
        Static first As Boolean = True
        Static offset_int As Integer       ' bytes already read from the current block

        Dim no_others As Boolean = False

        If mCleared_bool Then
            mCleared_bool = False
            first = True
        End If
        Do
            If first Then
                b.data_byt = Nothing
                b = Nothing

                If mBlocks_obj.Count > 0 Then

                    SyncLock mBlocks_obj
                        b = CType(mBlocks_obj.Dequeue, BlockByte)
                    End SyncLock

                    offset_int = 0
                    first = False

                Else

                    no_others = True

                End If
            End If

            If Not no_others Then

                Dim length_block_int As Integer = b.length_int - offset_int     ' block's remaining length
                Dim length_buff_int As Integer = max_bytes_int - length_int     ' buffer's remaining length

                ' how many bytes can be moved in out_data_byt()
                Dim move_bytes_int As Integer = CInt(IIf(length_buff_int <= length_block_int, length_buff_int, length_block_int))

                Array.Copy(b.data_byt, offset_int, out_data_byt, length_int, move_bytes_int)

                offset_int += move_bytes_int
                length_int += move_bytes_int

                ' When the block is used up, the next pass dequeues the following one; otherwise
                ' the loop ends because the output buffer is full.
                first = offset_int = b.length_int   ' flag = True --> current block is finished
            End If

        Loop Until (length_int = max_bytes_int Or no_others)

        Threading.Interlocked.Add(mLength_int, -length_int)

        Return length_int

    End Function

End Class
