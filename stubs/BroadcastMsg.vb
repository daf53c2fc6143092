' Stand-in for TorneRel.Libraries.BroadcastMsg, the maker's parser of the live price feed, which
' can't be had. It parses one feed line; the control reads only "LE" (last execution) lines.
'
' A line is fields separated by "|"; field 0 is the message type. An "LE" line has 12 fields:
'   0 "LE"   1 symbol   2 last   3 change   4 previous close   5 IPO price
'   6, 7, 8 not read by the control   9 ceiling   10 floor   11 not read by the control
' The control reads 1 to 4 by SET_LE and IPO, ceiling and floor by their distance from the end
' (count - 7, count - 3, count - 2).
' Example: LE|PTT|34.75|0.50|34.25|0|0|0|0|44.50|24.00|0

Namespace TorneRel.Libraries.BroadcastMsg

    Public Class Message

        Public Enum SET_LE
            SYMBOL = 1
            LAST = 2
            CHANGE = 3
            PRV = 4
        End Enum

        Private arrFields() As String = {}

        Public Sub DataInMsg(ByVal Text As String)
            arrFields = Text.Split("|"c)
        End Sub

        Public ReadOnly Property MsgType As String
            Get
                Return GetValue(0)
            End Get
        End Property

        ''' <summary>
        ''' A field past either end reads as "".
        ''' </summary>
        Public Function GetValue(ByVal Index As Integer) As String
            If Index < 0 OrElse Index >= arrFields.Length Then Return ""
            Return arrFields(Index)
        End Function

        Public Function GetFieldCount() As Integer
            Return arrFields.Length
        End Function
    End Class
End Namespace
