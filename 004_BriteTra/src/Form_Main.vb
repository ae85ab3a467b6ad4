' Full-screen picture viewer window that opens the file named by the last command-line argument.
' Screen size and background color are restored from settings, then the window is sized to a
' screen mode, and the picture manager is initialized to that size. Wheel, arrow keys and the
' context menu ask the manager to change, rotate or recache the picture. Manager and message
' events repaint the picture box, which draws the current picture with the message on top. On
' close the manager and message layer are disposed and the settings are saved.
Namespace BriteTra
Public Class Form_Main
    Private WithEvents Manager As New PictureManager
    Private LastBmpLoadedFromPBox As Boolean = False
    Private WithEvents ScreenTSCB As TSCBHelper(Of ScreenMode, Screen)
    ''' <summary>
    ''' The background color is stored as its ARGB integer and the screen mode as the combo index.
    ''' The ScreenMode getter and setter use ScreenTSCB, so Load and Save must only run after OnLoad
    ''' has created it.
    ''' </summary>
    Private Settings As New SettingsManager( _
                                            New PropertyBinder("BGColor", Function() BackColor.ToArgb.ToString, Sub(Value) BackColor = Color.FromArgb(Convert.ToInt32(Value))), _
                                            New PropertyBinder("ScreenMode", Function() ScreenTSCB.SelectedIndex.ToString, Sub(Value) ScreenTSCB.TrySetIndexWithoutApplying(Convert.ToInt32(Value))) _
                                           )
    ''' <summary>
    ''' True only when the command-line path exists. This gates input, the menu and manager disposal
    ''' on close.
    ''' </summary>
    Private AllowInteraction As Boolean

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' The two fixed modes fill combo indices 0 and 1, and each screen follows from index 2 on.
        ' SelectScreenModeFromIndex relies on this layout.
        ScreenTSCB = New TSCBHelper(Of ScreenMode, Screen)(Main_TSCB_ScreenSelect, {ScreenMode.Auto, ScreenMode.VirtualScreenSize}, AddressOf ConvertScreenModeToText, AddressOf ConvertScreenToText)
        ScreenTSCB.SetItems(Screen.AllScreens)
        ' Screens are listed before loading, so the restored index points into a filled combo. It
        ' is restored without firing IndexChanged and is applied on the next line.
        Settings.Load()
        SelectScreenModeFromIndex(True)

        AddHandler MessageManager.MessageChanged, AddressOf MessageChanged
        MessageManager.Initialize(Color.Red, New Font("Consolas", 14))
        If Environment.GetCommandLineArgs.Length > 1 Then
            ' GetCommandLineArgs(0) is the executable, so a length above one means at least one
            ' argument was given. Only the last argument is used.
            IOHelper.Initialize(Environment.GetCommandLineArgs(Environment.GetCommandLineArgs.Length - 1))
            If IOHelper.InitialPathExists Then
                ' The form has already been sized by SelectScreenModeFromIndex, so the manager
                ' starts with the target screen's dimensions.
                Manager.Initialize(Me.Width, Me.Height)
                AllowInteraction = True
            Else
                AllowInteraction = False
                MessageManager.Update("Ungültige oder nicht existierende Datei als Befehlszeilenargument angegeben")
            End If
        Else
            AllowInteraction = False
            MessageManager.Update("Keine Datei als Befehlszeilenargument angegeben")
        End If

        MyBase.OnLoad(e)
    End Sub
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        If AllowInteraction Then
            ' Scrolling down gives a negative delta and moves to the next picture. Scrolling up
            ' moves to the previous one, and a delta of zero does nothing.
            If e.Delta < 0 Then
                SwitchBmp(True)
            ElseIf e.Delta > 0 Then
                SwitchBmp(False)
            End If
        End If
        MyBase.OnMouseWheel(e)
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If AllowInteraction Then
            Select Case e.KeyCode
                Case Keys.Right
                    SwitchBmp(True)
                Case Keys.Left
                    SwitchBmp(False)
                Case Keys.Escape
                    Me.Close()
            End Select
        End If
        MyBase.OnKeyDown(e)
    End Sub
    ''' <summary>
    ''' On success any shown message is cleared. Out of memory sets the text without raising
    ''' MessageChanged, rebuilds the cache and then repaints once. An invalid bitmap only updates
    ''' the message.
    ''' </summary>
    Private Sub SwitchBmp(ByVal TrueNext_FalsePrevious As Boolean)
        Try
            If TrueNext_FalsePrevious Then
                Manager.NextPicture()
            Else
                Manager.PreviousPicture()
            End If
            MessageManager.Clear()
        Catch ex As OutOfMemoryException
            MessageManager.SetTextWithoutUpdate("Fehler beim Laden des Bildes:" & Environment.NewLine & ex.Message)
            Manager.RefreshCache()
            PictureBox_Main.Invalidate()
        Catch ex As InvalidBitmapException
            MessageManager.Update("Fehler beim Laden des Bildes:" & Environment.NewLine & ex.Message, False)
        End Try
    End Sub
    Private Sub MessageChanged()
        PictureBox_Main.Invalidate()
        ' Update forces the repaint now instead of waiting for the message loop.
        PictureBox_Main.Update()
    End Sub
    Private Sub ManagerPictureChanged() Handles Manager.PictureChanged
        PictureBox_Main.Invalidate()
    End Sub
    ''' <summary>
    ''' Index 0 follows the form's current screen only when EnableAutoSelect is True, which is only
    ''' at load; later it uses the primary screen. Index 1 spans all monitors. Index n from 2 upward
    ''' is AllScreens(n - 2); for example, index 3 is the second screen.
    ''' </summary>
    Private Sub SelectScreenModeFromIndex(Optional ByVal EnableAutoSelect As Boolean = False)
        Select Case ScreenTSCB.SelectedIndex
            Case 0
                If EnableAutoSelect Then
                    Dim Target = Screen.FromControl(Me).Bounds
                    Me.Location = Target.Location
                    Me.Size = Target.Size
                Else
                    Dim Target = Screen.PrimaryScreen.Bounds
                    Me.Location = Target.Location
                    Me.Size = Target.Size
                End If
            Case 1
                Dim Target = SystemInformation.VirtualScreen
                Me.Location = Target.Location
                Me.Size = Target.Size
            Case Else
                Dim Target = Screen.AllScreens(ScreenTSCB.SelectedIndex - 2).Bounds
                Me.Location = Target.Location
                Me.Size = Target.Size
        End Select
    End Sub
    Private Sub PrepareMenu() Handles ContextMenuStrip_Main.Opening
        If AllowInteraction Then
            Dim EnableRotation = Not Manager.IsGifImage
            Main_TSMI_RotateNormal.Enabled = EnableRotation
            Main_TSMI_RotateRight.Enabled = EnableRotation
            Main_TSMI_Rotate180.Enabled = EnableRotation
            Main_TSMI_RotateLeft.Enabled = EnableRotation
            ' Manager.Index is zero-based. Index 0 of 5 pictures shows "1/5 : " followed by the
            ' file name.
            Main_TSMI_CurrentPicture.Text = (Manager.Index + 1).ToString & "/" & Manager.Count.ToString & " : " & IO.Path.GetFileName(Manager.Path)
            ' The screen list is rebuilt on every opening, so screens added or removed since the
            ' last opening appear in the combo.
            ScreenTSCB.SetItems(Screen.AllScreens)
            Dim CurrentScreen = Array.IndexOf(Screen.AllScreens, Screen.FromControl(Me))
            ' NextScreen and PreviousScreen index AllScreens at plus or minus one. These flags are
            ' what keep those indices in range.
            Main_TSMI_NextScreen.Enabled = (CurrentScreen < Screen.AllScreens.Length - 1)
            Main_TSMI_PreviousScreen.Enabled = (CurrentScreen > 0)
        Else
            Main_TSMI_RotateNormal.Enabled = False
            Main_TSMI_RotateRight.Enabled = False
            Main_TSMI_Rotate180.Enabled = False
            Main_TSMI_RotateLeft.Enabled = False
            Main_TSMI_ClearCache.Enabled = False
            Main_TSCB_ScreenSelect.Enabled = False
            Main_TSMI_NextScreen.Enabled = False
            Main_TSMI_PreviousScreen.Enabled = False
            Main_TSMI_CurrentPicture.Text = "Kein Bild angegeben"
        End If
    End Sub

    Private Sub RotateNormal() Handles Main_TSMI_RotateNormal.Click
        Manager.RotatePicture(PictureManager.RotationMode.Normal)
    End Sub
    Private Sub RotateRight() Handles Main_TSMI_RotateRight.Click
        Manager.RotatePicture(PictureManager.RotationMode.Right)
    End Sub
    Private Sub RotateUpsideDown() Handles Main_TSMI_Rotate180.Click
        Manager.RotatePicture(PictureManager.RotationMode.UpsideDown)
    End Sub
    Private Sub RotateLeft() Handles Main_TSMI_RotateLeft.Click
        Manager.RotatePicture(PictureManager.RotationMode.Left)
    End Sub
    Private Sub SwitchBGColor() Handles Main_TSMI_SwitchBGColor.Click
        ' Only RGB is compared, so a black with any alpha counts as black. Every other color
        ' switches to black.
        If BackColor.R = Color.Black.R AndAlso BackColor.G = Color.Black.G AndAlso BackColor.B = Color.Black.B Then
            BackColor = Color.White
        Else
            BackColor = Color.Black
        End If
    End Sub
    Private Sub ClearCache() Handles Main_TSMI_ClearCache.Click
        Manager.RefreshCache()
    End Sub

    Private Sub NextScreen() Handles Main_TSMI_NextScreen.Click
        ' The form's screen index plus one. PrepareMenu only enables this item when a next screen
        ' exists.
        Dim Target = Screen.AllScreens(Array.IndexOf(Screen.AllScreens, Screen.FromControl(Me)) + 1).Bounds
        Me.Location = Target.Location
        Me.Size = Target.Size
        ' The manager is resized after the form moves, so it gets the new screen's size.
        Manager.ChangeTargetSize(Me.Width, Me.Height)
    End Sub
    Private Sub PreviousScreen() Handles Main_TSMI_PreviousScreen.Click
        Dim Target = Screen.AllScreens(Array.IndexOf(Screen.AllScreens, Screen.FromControl(Me)) - 1).Bounds
        Me.Location = Target.Location
        Me.Size = Target.Size
        Manager.ChangeTargetSize(Me.Width, Me.Height)
    End Sub
    Private Sub ChangeScreenMode() Handles ScreenTSCB.IndexChanged
        ContextMenuStrip_Main.Close()
        SelectScreenModeFromIndex()
        ' The screen mode is applied even when the index is unchanged. The manager is resized only
        ' when the index really differs.
        If ScreenTSCB.SelectedIndex <> ScreenTSCB.PreviousIndex Then
            Manager.ChangeTargetSize(Me.Width, Me.Height)
        End If
    End Sub

    Private Sub PBoxPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox_Main.Paint
        ' While a message is visible, the previous picture is drawn instead of the current one.
        Dim ShownPicture = If(MessageManager.Visible, Manager.TempPreviousPic, Manager.Pic)
        If Manager.IsInitialized AndAlso ShownPicture IsNot Nothing AndAlso Not Manager.DisablePicture AndAlso Not ShownPicture.IsDisposed Then
            Try
                With ShownPicture
                    ' Animated frames are reserved around the draw and scaled into Rectangle with
                    ' bicubic interpolation. Still pictures are drawn at the origin at their own
                    ' size.
                    If .IsAnimated Then
                        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        .ReserveBmp()
                        e.Graphics.DrawImage(.Bmp, .Rectangle)
                        .UnReserveBmp()
                    Else
                        e.Graphics.DrawImage(.Bmp, 0, 0)
                    End If
                End With
            Catch ex As OutOfMemoryException
                ' The text is set without raising MessageChanged, because an Update here would
                ' start a repaint from inside this paint handler.
                MessageManager.SetTextWithoutUpdate("Fehler beim Zeichnen des Bildes:" & Environment.NewLine & ex.Message)
                Manager.RefreshCache()
            End Try
        End If
        ' The message is drawn last, so it overlays the picture.
        MessageManager.DrawToGraphics(e.Graphics)
        MyBase.OnPaint(e)
    End Sub

    Private Sub CloseOnDoubleClick() Handles PictureBox_Main.MouseDoubleClick
        Me.Close()
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If AllowInteraction Then
            ' The picture box image is detached and the form is resized before the manager
            ' disposes its pictures.
            PictureBox_Main.Image = Nothing
            Me.Size = New Size(340, 62)
            Manager.Dispose()
        End If
        MessageManager.Dispose()
        ' Settings are saved last, after disposal, and store the current background color and
        ' combo index.
        Settings.Save()
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' These values equal the combo indices of the two fixed entries.
    ''' </summary>
    Public Enum ScreenMode
        Auto = 0
        VirtualScreenSize = 1
    End Enum

    Private Shared Function ConvertScreenModeToText(ByVal Item As ScreenMode) As String
        Select Case Item
            Case ScreenMode.Auto
                Return "Automatisch"
            Case ScreenMode.VirtualScreenSize
                Return "Gesamter Anzeigebereich"
            Case Else
                ' Only the two defined modes have a label; any other value throws.
                Throw New ArgumentOutOfRangeException("Item", Item, "'" & Item.ToString & "' ist kein gültiger Wert für ScreenMode")
        End Select
    End Function
    Private Shared Function ConvertScreenToText(ByVal Item As Screen) As String
        ' The label uses the screen's one-based position in AllScreens; the second screen shows 2.
        Return "Immer Bildschirm " & (Array.IndexOf(Screen.AllScreens, Item) + 1).ToString
    End Function

End Class
End Namespace
