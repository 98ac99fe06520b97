''' <summary>
''' Small progress form shown while settings load and apply without the main window.
''' </summary>
Partial Public Class frmFloating

End Class
