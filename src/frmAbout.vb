''' <summary>
''' Shows a text, set by the caller in TextBox1, with the caller's title.
''' </summary>
Partial Public Class frmAbout

End Class
