' Reports a file that could not be read as an image, keeping the load error as the inner
' exception.
Namespace BriteTra
Public Class InvalidBitmapException
    Inherits Exception

    Public Sub New(ByVal NewFileName As String, ByVal NewInnerException As Exception)
        MyBase.New("Die Datei '" & NewFileName & "' ist beschädigt.", NewInnerException)

    End Sub
End Class
End Namespace
