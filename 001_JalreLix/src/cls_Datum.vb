Public Class cls_Datum
    Public Function TrySetDatum(TheInitialDate As Date, TheInitialDay As String, TheInitialMonth As String, TheInitialYear As String) As Date
        Dim lastDay As Integer
        ' Years outside 2011 to the current year or months outside 1 to 12 return the initial date
        ' unchanged. Val yields 0 for text that is not a number, so such input is rejected.
        If Val(TheInitialYear) < 2011 Or Val(TheInitialYear) > Now.Year Then Return TheInitialDate
        If Val(TheInitialMonth) < 1 Or Val(TheInitialMonth) > 12 Then Return TheInitialDate
        lastDay = Date.DaysInMonth(Val(TheInitialYear), Val(TheInitialMonth))
        ' Here a day past the month end is rejected, while the Integer overload clamps it.
        If Val(TheInitialDay) < 1 Or Val(TheInitialDay) > lastDay Then Return TheInitialDate
        Return DateSerial(Val(TheInitialYear), Val(TheInitialMonth), Val(TheInitialDay))
    End Function
    Public Function TrySetDatum(TheInitialDate As Date, TheInitialDay As Integer, TheInitialMonth As Integer, TheInitialYear As Integer) As Date
        Dim lastDay As Integer
        ' The upper year bound is the current year, not a fixed one.
        If TheInitialYear < 2011 Or TheInitialYear > Now.Year Then Return TheInitialDate
        If TheInitialMonth < 1 Or TheInitialMonth > 12 Then Return TheInitialDate
        lastDay = Date.DaysInMonth(TheInitialYear, TheInitialMonth)
        If TheInitialDay < 1 Then Return TheInitialDate
        ' A day past the month end is moved to the last day, e.g. 31 with month 2 and year 2016
        ' gives 29.02.2016.
        If TheInitialDay > lastDay Then TheInitialDay = lastDay
        Return DateSerial(TheInitialYear, TheInitialMonth, TheInitialDay)
    End Function
End Class
