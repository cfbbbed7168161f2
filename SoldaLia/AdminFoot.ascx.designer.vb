Option Strict On
Option Explicit On


Partial Public Class AdminFoot
End Class
