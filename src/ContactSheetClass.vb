' Declares an empty class with no members or behaviour of its own.
Option Explicit On
Public Class ContactSheetClass
End Class
