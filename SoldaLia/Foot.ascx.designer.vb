Option Strict On
Option Explicit On


Partial Public Class Controls_Foot
End Class
