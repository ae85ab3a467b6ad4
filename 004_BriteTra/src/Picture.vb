Namespace BriteTra
''' <summary>
''' Holds one image: either a full-size GIF with its Animator, or a bitmap handed in by the caller.
''' Dispose releases the image, the source stream and the animator.
''' </summary>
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

    Private _Bipm As Image
    Public ReadOnly Property Bipm As Image
        Get
            Return _Bipm
        End Get
    End Property

    ''' <summary>
    ''' Probes the image instead of keeping a flag. Reading Width on a disposed Image throws, which
    ''' is reported as disposed. A missing image also yields True.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Try
                Dim CurrentWidth = _Bipm.Width

                Return False
            Catch ex As Exception
                Return True
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Holds only what OverriddeRectangle last set, and is empty until a caller sets it.
    ''' </summary>
    Private OverriddenRectangle As Rectangle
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
            Return _Bipm.Width
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return _Bipm.Height
        End Get
    End Property

    ''' <summary>
    ''' Valid only for animated pictures; otherwise _Animator is Nothing.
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

    Private _BipmStream As IO.Stream

    Private WithEvents _Animator As Animator
#End Region

#Region "Create"
    Public Sub New(ByVal NewPath As String)
        _Path = NewPath
        _IsAnimated = IsGifImage(_Path)

        ' GDI+ needs the stream open for the image's whole lifetime, since frames are read from it
        ' during animation. The stream is released in Dispose.
        If _IsAnimated Then
            _BipmStream = New IO.FileStream(_Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Try
                _Bipm = Image.FromStream(_BipmStream)
            Catch
                _BipmStream.Dispose()
                Throw
            End Try
            _Animator = New Animator(_Bipm)

        Else
            ' New Bitmap from a path keeps the file locked until the bitmap is disposed.
            _Bipm = New Bitmap(_Path)

        End If
    End Sub

    ''' <summary>
    ''' Takes ownership of the bitmap: Dispose will dispose it.
    ''' </summary>
    Public Sub New(ByVal OriginalBitmap As Bitmap, ByVal HandleAsAnimated As Boolean)
        _IsAnimated = HandleAsAnimated

        _Bipm = OriginalBitmap

        If _IsAnimated Then
            _Animator = New Animator(_Bipm)

        End If
    End Sub
#End Region

#Region "Rotate"
    Public Sub Rotate(ByVal Mode As RotateFlipType)
        _Bipm.RotateFlip(Mode)
    End Sub

    ''' <summary>
    ''' Takes the monitor on the image object. Each call must be paired with UnReserveBipm on the
    ''' same thread.
    ''' </summary>
    Public Sub ReserveBipm()
        Threading.Monitor.Enter(_Bipm)
    End Sub

    Public Sub UnReserveBipm()
        Threading.Monitor.Exit(_Bipm)
    End Sub
#End Region

#Region "Animator"
    ''' <summary>
    ''' Starts the animation; for non-animated pictures this and UnLoaded do nothing.
    ''' </summary>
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
        If Not Me.disposedValue Then
            If disposing Then
                _Bipm.Dispose()
                If Not _BipmStream Is Nothing Then
                    _BipmStream.Dispose()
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
