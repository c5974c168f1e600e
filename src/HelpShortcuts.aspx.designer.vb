Option Strict On
Option Explicit On


Partial Public Class UI_HelpShortcuts

End Class
