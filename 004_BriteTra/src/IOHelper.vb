' Finds the image files that sit beside a start file so the viewer can page through them.
' Initialize first checks that the path exists and has one of the listed extensions. It then lists
' every file in the same folder whose extension is on the list and records where the start file
' falls in that list. The three read-only properties expose this shared result. They change only
' when a call passes the check; otherwise AllPaths and InitialIndex keep their previous values.
Namespace BriteTra
Public Class IOHelper
    ''' <summary>
    ''' Entries are matched against the lowercased extension, so ".JPG" and ".jpg" are both accepted
    ''' and any other extension is skipped.
    ''' </summary>
    Private Shared ReadOnly AllowedExtensions As String() = {".bmp", ".dib", ".ico", ".rle", ".png", ".jpg", ".jpeg", ".jpe", ".jfif", ".gif", ".tga", ".tif", ".tiff"}

#Region "Properties"
    Private Shared _InitialPathExists As Boolean
    Public Shared ReadOnly Property InitialPathExists As Boolean
        Get
            Return _InitialPathExists
        End Get
    End Property

    Private Shared _InitialIndex As Integer
    Public Shared ReadOnly Property InitialIndex As Integer
        Get
            Return _InitialIndex
        End Get
    End Property


    Private Shared _AllPaths As String()
    Public Shared ReadOnly Property AllPaths As String()
        Get
            Return _AllPaths
        End Get
    End Property
#End Region

#Region "Initialisation"
    Public Shared Sub Initialize(ByVal InitialPath As String)
        Dim FileExists = IO.File.Exists(InitialPath)

        ' Erst prüfen ob Pfad gültig ist, denn das ist wichtig!
        _InitialPathExists = False
        If FileExists Then
            Dim Extension As String = IO.Path.GetExtension(InitialPath).ToLower()

            For Each KnownExtension As String In AllowedExtensions
                If KnownExtension = Extension Then
                    _InitialPathExists = True
                    Exit For
                End If
            Next
        End If

        If _InitialPathExists Then
            ' A bare file name has no folder part, so the path is made full first.
            InitialPath = IO.Path.GetFullPath(InitialPath)
            ' Verzeichnis des InitialPath finden und alle Dateien auflisten
            Dim AllPathsList As New List(Of String)

            For Each Path As String In IO.Directory.GetFiles(IO.Path.GetDirectoryName(InitialPath))
                For Each Extension As String In AllowedExtensions
                    If IO.Path.GetExtension(Path).ToLower() = Extension Then
                        AllPathsList.Add(Path)
                        Exit For
                    End If
                Next
            Next

            ' Array.IndexOf compares exact strings, which is why the path was made full above.
            ' GetFiles returns paths built from the same folder, so the start file matches its own
            ' entry.
            _AllPaths = AllPathsList.ToArray()

            ' Index des InitialPath herausfinden
            _InitialIndex = Array.IndexOf(_AllPaths, InitialPath)
        End If
    End Sub
#End Region

End Class
End Namespace
