Option Strict On
Option Explicit On

Partial Public Class default2

End Class
