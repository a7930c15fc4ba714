' Keeps a bounded window of recent Double values and averages either all of them or the newest
' few. Values live in a one-based Collection with the oldest at position 1, and every member locks
' that collection, so one thread can add while another reads. Flatten holds the lock while calling
' Count and Clear, which lock again; this works because Monitor locks are re-entrant.
Option Explicit On 
Option Strict On

Class CMovingAverage
    '#impl: must NOT of base CStreamSink, because then memory 
    '       copy IS required when data input/output
    Private mStorage_obj As New Collection()
    Private mMovingAverageCount As Integer = 2

    Public Property MovingAverageCount() As Integer
        Get
            MovingAverageCount = mMovingAverageCount
        End Get
        Set(ByVal value_int As Integer)
            ' Values below 2 are ignored. Lowering the limit drops the oldest values at the next Add.
            If value_int > 1 Then
                SyncLock mStorage_obj
                    mMovingAverageCount = value_int
                End SyncLock
            End If
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            SyncLock mStorage_obj
                Count = mStorage_obj.Count
            End SyncLock
        End Get
    End Property

    Public Sub Clear()
        SyncLock mStorage_obj
            While mStorage_obj.Count > 0
                mStorage_obj.Remove(1)
            End While
        End SyncLock
    End Sub

    Public Sub Add(ByVal value_dbl As Double)
        SyncLock mStorage_obj
            With mStorage_obj
                ' Removes the oldest entries until there is room, e.g. with limit 3 and values 1,
                ' 2, 3, adding 4 leaves 2, 3, 4.
                Do While .Count >= mMovingAverageCount
                    .Remove(1)
                Loop
                Call .Add(value_dbl)
            End With
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replaces every stored value with the current mean but keeps the count, so later averages
    ''' start from a smoothed window.
    ''' </summary>
    Public Sub Flatten()
        Dim CurrVal_dbl As Double
        Dim CurrCount_int As Integer

        SyncLock mStorage_obj
            CurrVal_dbl = MovingAverage()
            CurrCount_int = Count
            Clear()
            While CurrCount_int > 0
                mStorage_obj.Add(CurrVal_dbl)
                CurrCount_int -= 1
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Valid indexes run from 0 to Count - 1; with 2, 3, 4 stored, index 0 gives 4 and index 2
    ''' gives 2.
    ''' </summary>
    Public ReadOnly Property Item(ByVal index_int As Integer) As Double
        Get
            SyncLock mStorage_obj
                'index_int = 0 --> most recent item
                Item = CDbl(mStorage_obj.Item(mStorage_obj.Count - index_int))
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' A count of 0, or one larger than the number stored, averages every value; an empty window
    ''' gives 0.
    ''' </summary>
    Public ReadOnly Property MovingAverage(Optional ByVal count_int As Integer = 0) As Double
        Get
            Dim ReturnValue As Double = 0.0
            Dim oldest_int As Integer
            Dim idx_int As Integer
            Dim total_int As Integer

            SyncLock mStorage_obj
                total_int = mStorage_obj.Count
                oldest_int = 1
                If count_int > 0 Then
                    ' With 2, 3, 4 stored and count_int 2, the sum starts at position 2, giving (3
                    ' + 4) / 2 = 3.5.
                    oldest_int = total_int - count_int + 1
                    If oldest_int < 1 Then
                        oldest_int = 1
                    End If
                End If
                If total_int > 0 Then
                    For idx_int = oldest_int To total_int
                        ReturnValue = ReturnValue + CDbl(mStorage_obj.Item(idx_int))
                    Next
                    ReturnValue = ReturnValue / (total_int - oldest_int + 1)
                End If
            End SyncLock

            MovingAverage = ReturnValue
        End Get
    End Property

End Class
