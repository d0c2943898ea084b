''' <summary>
''' A Windows Forms window subclassing Form that declares no members of its own.
''' </summary>
Public Class ConfirmFileReplace
    Inherits System.Windows.Forms.Form

End Class
