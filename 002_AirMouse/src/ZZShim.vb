' TEMPORARY compile shim: each block is replaced by the real code of its owner, then deleted.
' ===== BLOCK input (issue 4) =====
' ===== BLOCK app (issue 5) =====
' ===== BLOCK files (issue 6) =====
' ===== BLOCK media frmMain (issue 7) =====
Partial Public Class frmMain
    Private Sub startMediaPolling()
    End Sub
    Private Sub stopMediaPolling()
    End Sub
    Private Function pollPresentationApp(a As String, b As String) As Boolean
        Return False
    End Function
    Private Function sendPresentationKeyForCommand(a As String, b As String, c As String) As Boolean
        Return False
    End Function
    Private Sub stopPresentationPolling()
    End Sub
End Class
' ===== BLOCK settings (issue 8) =====
