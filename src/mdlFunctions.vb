''' <summary>
''' These helpers format numeric strings as two-decimal, thousands-grouped text and check whether
''' text is a usable number.
''' </summary>
Module mdlFunctions

    Public Function SetFormat(ByVal Value As String) As String
        Dim SetFormatVal As String = ""
        If IsNumeric(Value) Then
            ' For example, "1234.5" becomes "1,234.50", and non-numeric input returns an empty
            ' string.
            SetFormatVal = CDbl(Value).ToString("#,##0.00")
        End If
        Return SetFormatVal
    End Function

    Public Function ChkVal(ByVal Value As String) As String
        If Value = "" OrElse Not IsNumeric(Value) Then
            ' Unlike SetFormat, blank or non-numeric input yields "0.00".
            Value = "0.00"
        Else
            Value = Format(CDbl(Value), "#,##0.00")
        End If
        Return Value
    End Function

    Public Function CheckCompleteNumber(ByVal Text As String) As Boolean
        CheckCompleteNumber = False
        ' AndAlso skips CDbl for non-numeric text, and zero or negative values return False.
        If Text <> "" AndAlso IsNumeric(Text) AndAlso CDbl(Text) > 0 Then
            CheckCompleteNumber = True
        End If
    End Function

    Public Function CheckComplateNumberVatCM(ByVal strText As String) As Boolean
        CheckComplateNumberVatCM = False
        ' Unlike CheckCompleteNumber, this accepts zero and negative values.
        If strText <> "" AndAlso IsNumeric(strText) Then
            CheckComplateNumberVatCM = True
        End If
    End Function
End Module
