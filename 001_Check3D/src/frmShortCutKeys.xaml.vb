''' <summary>
''' Code-behind for the shortcut key help window, which holds no code.
''' </summary>
Public Class frmShortCutKeys

End Class
