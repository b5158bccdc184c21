Option Infer Off
Option Explicit On


''' <summary>
''' Declares no members or event handlers in this class body.
''' </summary>
Public Class frmFolderName

End Class
