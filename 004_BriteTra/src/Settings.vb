' Loads and saves a flat list of name=value settings, one per PropertyBinder passed to the
' constructor. The constructor picks the settings directory once: beside the executable when
' Datas.txt there hashes to a fixed value, otherwise a BriteTra folder under local application
' data. Load first writes the binders' current values if the file is missing, then parses the file
' with IniHelper and copies each named value back into its binder. Save always rewrites the whole
' file from the binders, in their order.
IMports System.IO
IMports System.Text

Namespace BriteTra

    Public Class SettingsManager

        Private Const FileName As String = "Settings.ini"

        Private DirectoryPath As String
        ''' <summary>
        ''' Set once in the constructor, so Load and Save always use the same file.
        ''' </summary>
        Private FilePath As String '結局読み込まれる設定ファイル

        Private Bindings() As PropertyBinder

        Public Sub New(ParamArray NewBindings() As PropertyBinder)
            ' The array is kept as given, and its order sets both the line order Save writes and
            ' the order in which Load assigns values.
            Bindings = NewBindings

            '設定ファイルディレクトリを決定
            Dim ApplicationDirectory As String = Application.StartupPath
            Dim DatasPath As String = Path.Combine(ApplicationDirectory, "Datas.txt")
            ' AndAlso keeps the file from being read when it does not exist; a missing file or any
            ' other content falls through to the per-user folder.
            If File.Exists(DatasPath) AndAlso File.ReadAllText(DatasPath, Encoding.Default).GetHashCode() = -1432795595 Then
                DirectoryPath = ApplicationDirectory
            Else
                '下記に設定ファイルが存在する可能性がある
                DirectoryPath = Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    "BriteTra"
                )
            End If

            '設定ファイルパスを決定
            FilePath = Path.Combine(DirectoryPath, FileName)
        End Sub

        Public Sub Load()
            If (Not File.Exists(FilePath)) Then
                ' On first run this stores the binders' current values, so the read below finds a
                ' line for every binding.
                Save()
            End If

            Dim Ini As New IniHelper(File.ReadAllLines(FilePath, Encoding.Default))

            '列挙してバインド
            For Each Binding In Bindings
                Dim LineFromName As IniHelper.Line = Ini.FindLineFromName(Binding.Name)
                If LineFromName Is Nothing Then
                    ' A binding with no matching line stops the load, and the bindings before it
                    ' have already received their values.
                    Throw New IniValueNotFoundException(FilePath, Binding.Name)
                Else
                    ' A line written as "name=" gives Nothing here; Save turns Nothing into an
                    ' empty value through &, so such a value survives a save and reload.
                    Binding.Value = LineFromName.Value
                End If
            Next

        End Sub
        Public Sub Save()
            If (Not Directory.Exists(DirectoryPath)) Then
                Directory.CreateDirectory(DirectoryPath)
            End If

            File.WriteAllLines(FilePath, Array.ConvertAll(Bindings, Function(Item) Item.Name & "=" & Item.Value), Encoding.Default)
        End Sub

        Private Class IniHelper

            Private Lines As IEnumerable(Of Line)

            Public Sub New(NewLines() As String)
                Dim NewLineList As New List(Of Line)
                For Each NewLine In NewLines
                    ' Splits at the first "=", so "a=b=c" gives name "a" and value "b=c"; "a="
                    ' gives a value of Nothing. A line without "=" is skipped.
                    Dim Index As Integer = NewLine.IndexOf("="c)
                    If Index < 0 Then Continue For
                    ' The name is not trimmed, so "Size = 3" gives the name "Size " with the value
                    ' " 3", and that name does not match a binding named "Size".
                    Dim NewName As String = NewLine.Remove(Index)
                    Dim NewValue As String
                    If (Index = NewLine.Length - 1) Then
                        NewValue = Nothing
                    Else
                        NewValue = NewLine.Substring(Index + 1)
                    End If
                    NewLineList.Add(New Line(NewName, NewValue))
                Next
                Lines = NewLineList
            End Sub

            Public Function FindLineFromName(Name As String) As Line
                For Each Item In Lines
                    ' The first match is returned, so when a name appears more than once its later
                    ' lines are ignored.
                    If (Item.Name = Name) Then
                        Return Item
                    End If
                Next
                Return Nothing
            End Function

            Public Class Line
                Public ReadOnly Property Name As String
                Public ReadOnly Property Value As String
                Public Sub New(NewName As String, NewValue As String)
                    Name = NewName
                    Value = NewValue
                End Sub
            End Class

        End Class

    End Class

    '.NET3.0の関数をVBでも使う
    Public Delegate Function Func(Of Out TResult)() As TResult
    Public Delegate Function Func(Of In T, Out TResult)(Value As T) As TResult

End Namespace
