''' <summary>
''' Shows one shortcut key and its action text in two labels through write-only properties.
''' </summary>
<Serializable()>
Public Class ctrlShortCutKeyEntry
    WriteOnly Property ShortCutKey As String
        Set(value As String)
            Me.lblShortcutKey.Content = value
        End Set
    End Property

    WriteOnly Property ShortCutKeyAction As String
        Set(value As String)
            Me.lblShortcutKeyAction.Content = value
        End Set
    End Property
End Class
