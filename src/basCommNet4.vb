''' <summary>
''' Shared helpers: a wait that keeps pumping window messages every 10 ms, and URL decoding that
''' returns the input unchanged if decoding throws.
''' </summary>
Module basCommNet4
    '共通の情報
    Public Sub pSleepDoEvents(ByVal mSec As Long)
        Dim i As Long
        ' Waits in whole 10 ms slices, rounding up: mSec=25 sleeps three times (30 ms), and zero
        ' or a negative value skips the loop.
        For i = 0 To mSec - 1 Step 10
            System.Threading.Thread.Sleep(10)
            Call System.Windows.Forms.Application.DoEvents()
        Next i
    End Sub

    ' URLエンコードの解除（失敗した時は、そのまま）
    Public Function pURLDecode(ByVal strIn As String) As String
        Dim retBuf As String = strIn
        Try
            retBuf = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception
            '変換失敗
        End Try
        Return retBuf
    End Function

End Module
