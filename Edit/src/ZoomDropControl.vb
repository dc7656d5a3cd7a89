' Declares a public class whose body here contains no members.
Option Explicit On
Option Strict On
Option Infer Off
Public Class ZoomDropControl

End Class
