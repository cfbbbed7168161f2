Option Strict On
Option Explicit On

Partial Public Class Controls_Head
End Class
