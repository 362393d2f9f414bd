''' <summary>
''' Formats a byte count with a unit: Byte below 1024, then KB, MB, or GB with one decimal. Only the
''' first step uses &gt;=, so 1048576 is divided by 1024 and reads "1,024KB", not "1MB".
''' </summary>
Class Utility
    Public Shared Function ExchangeUnit(ByVal nSize As Long) As String
        Dim strRet As String
        Dim dKB As Double

        Dim nUnit As Long = 1
        dKB = nSize / (nUnit * 1024)
        If (dKB >= 1) Then
            nUnit = nUnit * 1024
            dKB = nSize / (nUnit * 1024)
            If (dKB > 1) Then
                nUnit = nUnit * 1024
                dKB = nSize / (nUnit * 1024)
                If (dKB > 1) Then
                    nUnit = nUnit * 1024
                    strRet = Format((nSize / nUnit), "#,##0.0") & "GB"
                Else
                    strRet = Format((nSize / nUnit), "#,##0") & "MB"
                End If
            Else
                strRet = Format((nSize / nUnit), "#,##0") & "KB"
            End If
        Else
            strRet = Format((nSize / nUnit), "#,##0") & "Byte"
        End If
        Return strRet
    End Function
End Class
