' Keeps one cache slot per path found by IOHelper and builds the picture for the current index
' only when it is first shown. Initialize must run after IOHelper.Initialize, because it takes
' AllPaths and InitialIndex from there. Navigation, rotation and refresh all follow the same
' order: stop the current picture, change the index or empty slots, fill the current slot with
' CheckCache, start it with LoadCurrent, then raise PictureChanged. Still images are scaled once
' into a TargetWidth by TargetHeight bitmap, while GIFs are kept whole with a fitted rectangle.
' Progress is reported through MessageManager while a slot is built.
Namespace BriteTra
Public Class PictureManager
    Implements IDisposable

    Private Enum TryCreateBmpState
        ' Starten
        Start = 0
        ' Cache aufräumen und erneut versuchen
        FreeOne = 1
        ' Aggressiv versuchen
        FreeTwo = 2
        ' Gänzlich leeren
        FreeAll = 3
        ' Aufgeben
        Nope = 4
    End Enum

    ''' <summary>
    ''' The number is the count of clockwise quarter turns applied in CheckCache; for example, Left
    ''' = 3 maps to Rotate270FlipNone.
    ''' </summary>
    Public Enum RotationMode
        Normal = 0
        Right = 1
        UpsideDown = 2
        Left = 3
    End Enum

#Region "PictureCache und Index"
    ''' <summary>
    ''' Same length as Paths. A slot is Nothing until its picture is built, and pictures left behind
    ''' by navigation stay cached until a refresh or DisposeLargestBmp frees them.
    ''' </summary>
    Private PictureCache() As Picture
    Private Paths() As String

    Private _IsInitialized As Boolean = False
    Public ReadOnly Property IsInitialized As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property


    Private _Index As Integer = 0
    Public ReadOnly Property Index As Integer
        Get
            Return _Index
        End Get
    End Property

    Private TargetWidth As Integer
    Private TargetHeight As Integer

    Public ReadOnly Property Count As Integer
        Get
            Return Paths.Length
        End Get
    End Property

    Public ReadOnly Property IsGifImage As Boolean
        Get
            Return Picture.IsGifImage(Paths(_Index))
        End Get
    End Property

    Public ReadOnly Property Pic As Picture
        Get
            Return PictureCache(_Index)
        End Get
    End Property

    ''' <summary>
    ''' Set only inside NextPicture and PreviousPicture and cleared before they return, or cleared
    ''' by CurrentBitmapInvalid when loading fails.
    ''' </summary>
    Private _TempPreviousPic As Picture = Nothing
    Public ReadOnly Property TempPreviousPic As Picture
        Get
            Return _TempPreviousPic
        End Get
    End Property

    Private _DisablePicture As Boolean = False
    Public ReadOnly Property DisablePicture As Boolean
        Get
            Return _DisablePicture
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return Paths(_Index)
        End Get
    End Property

#End Region

#Region "Initialize"

    Public Sub Initialize(ByVal NewTargetWidth As Integer, ByVal NewTargetHeight As Integer)
        TargetWidth = NewTargetWidth
        TargetHeight = NewTargetHeight

        ' Cache initialisieren
        Paths = IOHelper.AllPaths
        ReDim PictureCache(0 To Paths.Length - 1)
        _Index = IOHelper.InitialIndex
        _IsInitialized = True

        CheckCache()
        LoadCurrent()

        RaiseEvent PictureChanged()
    End Sub
#End Region

#Region "Change Picture"
    Public Event PictureChanged()

    ''' <summary>
    ''' Does nothing at the last picture. The outgoing picture is held in TempPreviousPic while the
    ''' next one loads, so a redraw during loading can still show it. If loading throws, _Index has
    ''' already moved and the slot stays Nothing.
    ''' </summary>
    Public Sub NextPicture()
        If _Index < Paths.Length - 1 Then
            _TempPreviousPic = PictureCache(_Index)
            ' UnLoadCurrent stops the outgoing picture's animation but leaves it in its slot, so
            ' going back reuses it without reloading.
            UnLoadCurrent()

            _Index += 1

            CheckCache()
            LoadCurrent()

            _TempPreviousPic = Nothing

            RaiseEvent PictureChanged()
        End If
    End Sub

    Public Sub PreviousPicture()
        If _Index > 0 Then
            _TempPreviousPic = PictureCache(_Index)
            UnLoadCurrent()

            _Index -= 1

            CheckCache()
            LoadCurrent()

            _TempPreviousPic = Nothing

            RaiseEvent PictureChanged()
        End If
    End Sub
#End Region

#Region "Rotate"
    ''' <summary>
    ''' Rotation is applied to a fresh load of the file, not to the shown image, so it does not add
    ''' up: calling Right twice still shows the picture turned once. GIFs take the GIF branch of
    ''' CheckCache, which ignores Mode.
    ''' </summary>
    Public Sub RotatePicture(ByVal Mode As RotationMode)
        ' jetzige Pic rotieren
        RemoveHandler PictureCache(_Index).FrameChanged, AddressOf ReRaiseEvent_FrameChanged
        PictureCache(_Index).Dispose()
        PictureCache(_Index) = Nothing

        CheckCache(Mode)
        LoadCurrent()

        RaiseEvent PictureChanged()
    End Sub
#End Region

#Region "Load Current"
    Private Sub LoadCurrent()
        PictureCache(_Index).Loaded()
    End Sub

    Private Sub UnLoadCurrent()
        If Not PictureCache(_Index) Is Nothing Then
            PictureCache(_Index).UnLoaded()
        End If
    End Sub
#End Region

#Region "CheckCache"
    ''' <summary>
    ''' Does nothing when the current slot is already filled, so revisiting a cached picture costs
    ''' no reload. While a slot is built, progress rises step by step through MessageManager, and
    ''' Clear hides the overlay once the slot is set.
    ''' </summary>
    Private Sub CheckCache(Optional ByVal Mode As RotationMode = RotationMode.Normal)
        If PictureCache(_Index) Is Nothing Then
            MessageManager.Update("Lade Bild " & (_Index + 1).ToString() & "/" & Paths.Length.ToString() & " (" & IO.Path.GetFileName(Paths(_Index)) & ") ...", 0, True)

            If IsGifImage Then
                MessageManager.Update(30)

                Dim NewPicture As Picture = Nothing
                Try
                    NewPicture = New Picture(Paths(_Index))
                Catch ex As OutOfMemoryException
                    ' Clears TempPreviousPic so no outgoing image lingers for a file that failed.
                    ' Only OutOfMemoryException is translated here, and the slot stays Nothing.
                    CurrentBitmapInvalid()
                    Throw New InvalidBitmapException(Paths(_Index), ex)
                End Try

                ' The next step fits the GIF's full size into the target area; for example, 800 by
                ' 600 into 400 by 400 gives the rectangle 0, 50, 400, 300.
                MessageManager.Update(60)

                ' Rechteck überschreiben
                NewPicture.OverriddeRectangle(Resizer.Resize(NewPicture.Width, NewPicture.Height, TargetWidth, TargetHeight))

                ' Eventhandler registrieren
                AddHandler NewPicture.FrameChanged, AddressOf ReRaiseEvent_FrameChanged

                PictureCache(_Index) = NewPicture

                MessageManager.Update(90)
            Else
                MessageManager.Update(10)

                ' Every still image ends up on a canvas of exactly the target size, with the
                ' fitted picture centred on it by Resizer.
                Dim WorkingBmp As New Bitmap(TargetWidth, TargetHeight)

                MessageManager.Update(20)

                Dim OriginalBmp As Bitmap = Nothing

                Try
                    Try
                        ' New Bitmap raises ArgumentException for a file it cannot read as an
                        ' image, and that is mapped to InvalidBitmapException here.
                        OriginalBmp = New Bitmap(Paths(_Index))
                    Catch ex As ArgumentException
                        CurrentBitmapInvalid()
                        ' WorkingBmp is not yet owned by a Picture, so it has to be disposed here
                        ' before rethrowing.
                        WorkingBmp.Dispose()

                        Throw New InvalidBitmapException(Paths(_Index), ex)
                    End Try

                    MessageManager.Update(35)

                    ' Drehung beachten
                    Select Case Mode
                        Case RotationMode.Normal
                        Case RotationMode.Right
                            OriginalBmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
                        Case RotationMode.UpsideDown
                            OriginalBmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
                        Case RotationMode.Left
                            OriginalBmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    End Select

                    MessageManager.Update(50)

                    Using G As Graphics = Graphics.FromImage(WorkingBmp)
                        G.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

                        MessageManager.Update(60)

                        ' The rectangle is computed after rotation, so a Right turn of a 600 by
                        ' 800 file fits the rotated 800 by 600 size.
                        G.DrawImage(OriginalBmp, Resizer.Resize(OriginalBmp.Width, OriginalBmp.Height, TargetWidth, TargetHeight))
                    End Using

                    MessageManager.Update(70)
                Finally
                    ' Runs on success and failure alike; the full-size source is never kept, only
                    ' the scaled WorkingBmp.
                    If Not OriginalBmp Is Nothing Then
                        OriginalBmp.Dispose()
                        OriginalBmp = Nothing
                    End If
                End Try

                Dim NewPicture As New Picture(WorkingBmp, False)

                MessageManager.Update(85)

                AddHandler NewPicture.FrameChanged, AddressOf ReRaiseEvent_FrameChanged
                PictureCache(_Index) = NewPicture
            End If

            MessageManager.Clear()
        End If
    End Sub

    Private Sub CurrentBitmapInvalid()
        _TempPreviousPic = Nothing
    End Sub
#End Region

#Region "Refresh Cache"
    ''' <summary>
    ''' DisablePicture stays True while all slots are emptied and the current one is rebuilt and
    ''' started, and PictureChanged is raised before it is reset.
    ''' </summary>
    Public Sub RefreshCache()
        _DisablePicture = True
        DisposeAllBmps()
        CheckCache()
        LoadCurrent()
        RaiseEvent PictureChanged()
        _DisablePicture = False
    End Sub

    ''' <summary>
    ''' Cached still images were rendered at the old size, so every slot is discarded and the
    ''' current one is rebuilt at the new size.
    ''' </summary>
    Public Sub ChangeTargetSize(ByVal NewTargetWidth As Integer, ByVal NewTargetHeight As Integer)
        TargetWidth = NewTargetWidth
        TargetHeight = NewTargetHeight

        RefreshCache()
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Frees the cached picture with the most pixels, counting width times height; for example,
    ''' 4000 by 3000 beats 3000 by 3000. Returns False only when every slot is empty. It may also
    ''' free the current slot, which leaves Pic as Nothing.
    ''' </summary>
    Private Function DisposeLargestBmp() As Boolean
        Dim LargestBmpIndex As Integer = -1
        Dim LargestBmpSize As Integer = 0

        For I As Integer = 0 To PictureCache.Length - 1

            If Not PictureCache(I) Is Nothing Then
                Dim Size = PictureCache(I).Width * PictureCache(I).Height
                If Size > LargestBmpSize Then
                    LargestBmpSize = Size
                    LargestBmpIndex = I
                End If
            End If
        Next

        If LargestBmpIndex = -1 Then
            Return False

        Else
            PictureCache(LargestBmpIndex).Dispose()
            PictureCache(LargestBmpIndex) = Nothing

            Return True

        End If
    End Function

    Private Sub DisposeAllBmps()
        MessageManager.Update("Leere Cache...", 0, True)

        ' Aims at one progress update per hundredth of the cache: 250 slots give a step of 2, and
        ' fewer than 100 slots give a step of 1.
        Dim StepSize As Integer = If(PictureCache.Length < 100, 1, PictureCache.Length \ 100)
        Dim Redraw As Boolean = False

        For I As Integer = 0 To PictureCache.Length - 1

            If I Mod StepSize = 0 Then
                Redraw = True
            End If

            If Not PictureCache(I) Is Nothing Then
                If Redraw Then
                    MessageManager.Update(Convert.ToSingle(I / PictureCache.Length * 100))
                End If

                PictureCache(I).Dispose()
                PictureCache(I) = Nothing
            End If
        Next

        MessageManager.Clear()
    End Sub
#End Region

#Region "IDisposable"
    Private disposedValue As Boolean  ' Ermittelt, ob redundante Aufrufe vorliegen

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The check allows Dispose before Initialize, when PictureCache was never created.
                If Not PictureCache Is Nothing Then DisposeAllBmps()
                PictureCache = Nothing
                Paths = Nothing
                _Index = Nothing
                TargetWidth = Nothing
                TargetHeight = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDispose Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose (Boolean ) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#End Region

#Region "Helper"
    ''' <summary>
    ''' Attached to each picture's FrameChanged in CheckCache, so every new GIF frame raises
    ''' PictureChanged.
    ''' </summary>
    Private Sub ReRaiseEvent_FrameChanged()
        RaiseEvent PictureChanged()
    End Sub
#End Region
End Class
End Namespace
