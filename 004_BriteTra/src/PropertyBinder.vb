' Exposes a named string value through a getter delegate and a setter delegate, holding no value
' of its own.
Namespace BriteTra
Public Class PropertyBinder

    Private _Name As String
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property


    Private _Getter As Func(Of String)
    Private _Setter As Action(Of String)

    ''' <summary>
    ''' Each read and write calls the delegates anew, so Value always reflects the bound source.
    ''' </summary>
    Public Property Value As String
        Get
            Return _Getter.Invoke()
        End Get
        Set(ByVal value As String)
            _Setter.Invoke(value)
        End Set
    End Property

    Public Sub New(ByVal NewName As String, ByVal NewGetter As Func(Of String), ByVal NewSetter As Action(Of String))
        _Name = NewName
        _Getter = NewGetter
        _Setter = NewSetter
    End Sub

End Class
End Namespace
