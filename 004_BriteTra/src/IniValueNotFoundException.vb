' Reports an entry missing from an ini file, keeping the file path and the entry name as
' properties.
Namespace BriteTra
Public Class IniValueNotFoundException
    Inherits Exception

    Private _Message As String
    Public Overrides ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property

    Private _FilePath As String
    Public ReadOnly Property FilePath As String
        Get
            Return _FilePath
        End Get
    End Property

    Private _EntryName As String
    Public ReadOnly Property EntryName As String
        Get
            Return _EntryName
        End Get
    End Property

    Public Sub New(ByVal NewFilePath As String, ByVal NewEntryName As String)
        _FilePath = NewFilePath
        _EntryName = NewEntryName

        ' The text is built once here and returned by the overridden Message, so Message returns
        ' this text rather than the base one.
        _Message = "Die Ini-Datei enthält Fehler:" & Environment.NewLine & _
                    "Der Eintrag '" & _EntryName & "' wurde gesucht, aber nicht gefunden." & Environment.NewLine & _
                    _FilePath
    End Sub


End Class
End Namespace
