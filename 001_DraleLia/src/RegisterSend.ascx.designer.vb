Option Strict On
Option Explicit On

Partial Public Class RegisterSend
End Class
