Namespace BriteTra
''' <summary>
''' Animator Class with GIF Animation support
''' </summary>
Public Class Animator
    Implements IDisposable

    Private Declare Function GdipGetPropertyItem Lib "gdiplus.dll" Alias "GdipGetPropertyItem" (ByVal image _
        As System.Runtime.InteropServices.HandleRef, ByVal propid As Integer, _
        ByVal size As Integer, ByVal buffer As IntPtr) As Integer

    Private Declare Unicode Function GdipGetPropertyItemSize Lib "gdiplus.dll" (ByVal image _
        As System.Runtime.InteropServices.HandleRef, _
        ByVal propid As Integer, ByRef size As Integer) As Integer

    Public ReadOnly Property Debug_Frame() As Integer
        Get
            Return CurrentFrame
        End Get
    End Property

    Public ReadOnly Property Debug_FrameCount() As Integer
        Get
            Return FrameCount
        End Get
    End Property

    Dim Img As Image
    Dim CurrentFrame As Integer
    Dim FrameCount As Integer
    Dim FrameDelays() As Int32
    Dim CurrentFrameTimer As Integer
    Dim IsAnimating As Boolean = False
    Private WithEvents AnimationThread As System.Threading.Thread

    Public Event FrameChanged()

    Sub New(ByVal NewImg As Image)
        Dim I, I4 As Integer
        Dim val As Byte()
        Img = NewImg
        ' Mono's GDI+ lists a still GIF under pages, not time: one frame that never changes.
        If Array.IndexOf(NewImg.FrameDimensionsList, Imaging.FrameDimension.Time.Guid) < 0 Then
            FrameCount = 1
            FrameDelays = {Integer.MaxValue}
            Return
        End If
        FrameCount = NewImg.GetFrameCount( _
            Imaging.FrameDimension.Time)
        ReDim FrameDelays(FrameCount - 1)
        ' Property &H5100 holds one 4-byte delay per frame, in hundredths of a second. A GIF
        ' without it gets a delay of 0 for each frame.
        If Array.IndexOf(NewImg.PropertyIdList, &H5100) < 0 Then
            val = New Byte(FrameCount * 4 - 1) {}
        Else
            val = GetPropertyItem(NewImg, &H5100).Value()
        End If
        For I = 0 To FrameCount - 1
            ' Mono's GDI+ gives only the current frame's delay, which then holds for every frame.
            I4 = (I * 4) Mod val.Length
            ' Each delay is little-endian, so bytes 0A 00 00 00 give 10, which is a tenth of a
            ' second.
            FrameDelays(I) = val(I4) Or CInt(val(I4 + 1)) << 8 Or _
                CInt(val(I4 + 2)) << 16 Or CInt(val(I4 + 3)) << 24
        Next
    End Sub

    Public Sub StartAnimation()
        CurrentFrame = 0
        IsAnimating = True
        ' Taken with the same lock as the thread's exit, so a thread that is stopping is not
        ' mistaken for a running one.
        Threading.Monitor.Enter(Img)
        If AnimationThread Is Nothing Then
            AnimationThread = New System.Threading.Thread(AddressOf DoAnimation)
            AnimationThread.IsBackground = True
            AnimationThread.Start()
        End If
        Threading.Monitor.Exit(Img)
    End Sub

    Public Sub EndAnimation()
        Threading.Monitor.Enter(Img)
        IsAnimating = False
        Threading.Monitor.Exit(Img)
    End Sub
    ''' <summary>
    ''' Does the unshared workload if Animator is threaded
    ''' </summary>
    Private Sub DoAnimation()
        While (True)
            Threading.Monitor.Enter(Img)

            ' The loop leaves with the lock still held, so AnimationThread is cleared under it and
            ' the lock is released only afterwards.
            If Not IsAnimating Then Exit While
            Threading.Monitor.Exit(Img)
            ' Each pass sleeps 50 ms, which is 5 hundredths, so a delay of 10 advances the frame
            ' after about 2 passes.
            CurrentFrameTimer += 5
            If CurrentFrameTimer >= FrameDelays(CurrentFrame) Then
                CurrentFrameTimer = 0
                CurrentFrame += 1
                ' After the last frame, playback wraps to frame 0.
                If CurrentFrame = FrameCount Then CurrentFrame = 0
                ' SelectActiveFrame and FrameChanged handlers run on the animation thread while
                ' the Img lock is held.
                ' The lock is released even when a handler throws or the thread is aborted.
                Threading.Monitor.Enter(Img)
                Try
                    Img.SelectActiveFrame(Drawing.Imaging.FrameDimension.Time, CurrentFrame)
                    RaiseEvent FrameChanged()
                Finally
                    Threading.Monitor.Exit(Img)
                End Try
            End If
            System.Threading.Thread.Sleep(50)
        End While
        AnimationThread = Nothing
        Threading.Monitor.Exit(Img)
    End Sub
    ''' <summary>
    ''' Gets a property item (bitmap info/bitrate etc etc)
    ''' </summary>
    Private Shared Function GetPropertyItem(ByVal Img As Image, _
        ByVal ItemID As Integer) As System.Drawing.Imaging.PropertyItem
        Dim NatImg As IntPtr
        Dim StatusVal As Integer
        Dim ValSize As Integer
        Dim ValBuf As IntPtr
        Dim ConvertToPropertyItem As Reflection.MethodInfo
        Dim PropConverter As Type
        Dim RetVal As System.Drawing.Imaging.PropertyItem
        ' Reads the GDI+ image handle from a private field, because the native calls need it.
        ' Mono's Image has no such field; there the public GetPropertyItem does the same.
        Dim NatField = Img.GetType().GetField( _
            "nativeImage", Reflection.BindingFlags.NonPublic _
            Or Reflection.BindingFlags.Instance)
        If NatField Is Nothing Then Return Img.GetPropertyItem(ItemID)
        NatImg = DirectCast(NatField.GetValue( _
            Img), IntPtr)
        StatusVal = GdipGetPropertyItemSize( _
            New System.Runtime.InteropServices.HandleRef( _
            Img, NatImg), ItemID, ValSize)
        If StatusVal <> 0 Then
            Throw New System.Exception()
        End If
        ' Returns Nothing when the image has no such item.
        If ValSize = 0 Then Return Nothing
        ValBuf = System.Runtime.InteropServices.Marshal. _
                 AllocHGlobal(ValSize)
        If ValBuf = IntPtr.Zero Then
            Throw New System.Exception()
        End If
        StatusVal = GdipGetPropertyItem( _
            New System.Runtime.InteropServices.HandleRef( _
            Img, NatImg), ItemID, ValSize, ValBuf)
        Try
            If StatusVal <> 0 Then
                Throw New System.Exception()
            End If
            PropConverter = GetType(System.Drawing.Imaging.PropertyItem). _
                Assembly.GetType("System.Drawing.Imaging.PropertyItemInternal")
            ConvertToPropertyItem = PropConverter.GetMethod( _
                "ConvertFromMemory", Reflection.BindingFlags.Static _
                Or Reflection.BindingFlags.NonPublic)
            ' ConvertFromMemory is asked for one item and returns an array, so only the first
            ' element is used.
            RetVal = DirectCast(ConvertToPropertyItem.Invoke(Nothing, _
                New Object() {ValBuf, 1}), System.Drawing.Imaging.PropertyItem())(0)
        Finally
            ' Frees the native buffer whether the conversion succeeds or throws.
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ValBuf)
        End Try
        Return RetVal
    End Function

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not (Me.disposedValue) Then
            If disposing Then
                IsAnimating = False
                If Not AnimationThread Is Nothing Then
                    If AnimationThread.IsAlive Then AnimationThread.Abort()
                    AnimationThread = Nothing
                End If
                CurrentFrame = 0
                FrameCount = 0
                FrameDelays = Nothing
                CurrentFrameTimer = Nothing
            End If
        End If
        ' This is set even when disposing is False.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' clears resources
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
