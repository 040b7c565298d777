Option Strict On
Option Explicit On

Partial Public Class isRunning
End Class
