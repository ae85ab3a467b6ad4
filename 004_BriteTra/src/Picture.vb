' Holds one displayed image with its file path, a drawing rectangle and, for GIF files, an
' animator. GIFs are read through a FileStream that stays open for the image's life, while other
' files are loaded with New Bitmap. The second constructor adopts a bitmap that has already been
' made. Loaded and UnLoaded start and stop the animation of animated pictures and do nothing
' otherwise, and the animator's FrameChanged is passed on as this class's FrameChanged. Dispose
' frees the image, the stream and the animator.
Namespace BriteTra
Public Class Picture
    Implements IDisposable

#Region "Properties"
    Private _IsAnimated As Boolean
    Public ReadOnly Property IsAnimated As Boolean
        Get
            Return _IsAnimated
        End Get
    End Property

    Private _Path As String
    Public ReadOnly Property Path As String
        Get
            Return _Path
        End Get
    End Property

    Private _Bmp As Image
    Public ReadOnly Property Bmp As Image
        Get
            Return _Bmp
        End Get
    End Property

    ''' <summary>
    ''' Reading Width on a disposed image throws, and any exception, including one from a null
    ''' image, is taken to mean disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Try
                Dim CurrentWidth = _Bmp.Width

                Return False
            Catch ex As Exception
                Return True
            End Try
        End Get
    End Property

    Private OverriddenRectangle As Rectangle
    ''' <summary>
    ''' Holds only what OverriddeRectangle stored; until then it is an empty rectangle at 0, 0.
    ''' </summary>
    Public ReadOnly Property Rectangle As Rectangle
        Get
            Return OverriddenRectangle
        End Get
    End Property
    Public Sub OverriddeRectangle(ByVal NewRectangle As Rectangle)
        OverriddenRectangle = NewRectangle
    End Sub

    Public ReadOnly Property Width As Integer
        Get
            Return _Bmp.Width
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return _Bmp.Height
        End Get
    End Property

    ''' <summary>
    ''' This and Debug_FrameCount only work on animated pictures; otherwise _Animator is Nothing and
    ''' reading them throws a NullReferenceException.
    ''' </summary>
    Public ReadOnly Property Debug_Frame As Integer
        Get
            Return _Animator.Debug_Frame
        End Get
    End Property

    Public ReadOnly Property Debug_FrameCount As Integer
        Get
            Return _Animator.Debug_FrameCount
        End Get
    End Property

    Private _BmpStream As IO.Stream

    Private WithEvents _Animator As Animator
#End Region

#Region "Create"
    Public Sub New(ByVal NewPath As String)
        _Path = NewPath
        _IsAnimated = IsGifImage(_Path)

        If _IsAnimated Then
            ' Image.FromStream needs its stream open for as long as the image is used. The stream
            ' is therefore kept in a field and only closed in Dispose or when loading fails.
            _BmpStream = New IO.FileStream(_Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Try
                _Bmp = Image.FromStream(_BmpStream)
            Catch
                _BmpStream.Dispose()
                Throw
            End Try
            _Animator = New Animator(_Bmp)

        Else
            _Bmp = New Bitmap(_Path)

        End If
    End Sub

    ''' <summary>
    ''' The passed bitmap is adopted, not copied: Dispose will dispose it, and Path stays Nothing.
    ''' </summary>
    Public Sub New(ByVal OriginalBitmap As Bitmap, ByVal HandleAsAnimated As Boolean)
        _IsAnimated = HandleAsAnimated

        _Bmp = OriginalBitmap

        If _IsAnimated Then
            _Animator = New Animator(_Bmp)

        End If
    End Sub
#End Region

#Region "Rotate"
    ''' <summary>
    ''' Rotates the held image in place, so repeated calls add up.
    ''' </summary>
    Public Sub Rotate(ByVal Mode As RotateFlipType)
        _Bmp.RotateFlip(Mode)
    End Sub

    ''' <summary>
    ''' Takes the monitor on the image object. Each call must be paired with UnReserveBmp on the
    ''' same thread.
    ''' </summary>
    Public Sub ReserveBmp()
        Threading.Monitor.Enter(_Bmp)
    End Sub

    Public Sub UnReserveBmp()
        Threading.Monitor.Exit(_Bmp)
    End Sub
#End Region

#Region "Animator"
    Public Sub Loaded()
        If _IsAnimated Then
            _Animator.StartAnimation()
        End If
    End Sub

    Public Sub UnLoaded()
        If _IsAnimated Then
            _Animator.EndAnimation()
        End If
    End Sub

    Public Event FrameChanged()
    Private Sub AnimatorFrameChanged() Handles _Animator.FrameChanged
        RaiseEvent FrameChanged()
    End Sub
#End Region

#Region "Helpers"
    Public Shared Function IsGifImage(ByVal Path As String) As Boolean
        Return IO.Path.GetExtension(Path).ToLower() = ".gif"
    End Function
#End Region

#Region "IDisposable"
    Private disposedValue As Boolean '' Ermittelt, ob redundante Aufrufe vorliegen

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes a second Dispose call do nothing, so the image is never disposed
        ' twice.
        If Not Me.disposedValue Then
            If disposing Then
                _Bmp.Dispose()
                If Not _BmpStream Is Nothing Then
                    _BmpStream.Dispose()
                End If
                If Not _Animator Is Nothing Then
                    _Animator.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub


#Region " IDispose Support "

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

#End Region
#End Region

End Class
End Namespace
