''' <summary>
''' Empty form class with no members or handlers of its own.
''' </summary>
Public Class FMNewDatabase

End Class
