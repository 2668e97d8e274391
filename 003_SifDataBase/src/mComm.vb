''' <summary>
''' Holds shared helpers: the current culture's currency symbol, captured once at module
''' initialization, an information message box for debugging, and single-quote doubling.
''' </summary>
Module mComm

    Public currencySymbol As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol

    Public Sub DebugMsg(ByVal s As String)
        MsgBox(s, MsgBoxStyle.Information, "Debug")
    End Sub

    Public Function ReplaceSingleQuotes(ByVal s As String) As String
        If InStr(s, "'") > 0 Then
            ReplaceSingleQuotes = Replace(s, "'", "''")
        Else
            ReplaceSingleQuotes = s
        End If
    End Function

End Module
