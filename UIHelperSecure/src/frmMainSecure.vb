Namespace UIHelperSecure

    ''' <summary>
    ''' The App program's main window.
    ''' </summary>
    Public Class frmMainSecure

    End Class

End Namespace
