' Shared status overlay: one message text and a 0–100 progress bar, kept in static fields that any
' code can use to report progress. Each Update overload writes only the values it receives, marks
' the overlay visible and raises MessageChanged so a listener can repaint. Clear resets everything
' and hides the overlay. DrawToGraphics paints the current state with the color and font from
' Initialize, so Initialize must run before the first draw and again after Dispose.
Namespace BriteTra
Public Class MessageManager

    Private Shared _MessageText As String = Nothing
    Private Shared _ProgressBarValue As Single = 0
    Private Shared _ProgressBarVisible As Boolean = False

#Region "Properties"

    Private Shared _Visible As Boolean
    Public Shared ReadOnly Property Visible As Boolean
        Get
            Return _Visible
        End Get
    End Property

    Public Shared ReadOnly Property MessageText As String
        Get
            Return _MessageText
        End Get
    End Property

    ''' <summary>
    ''' Changes the text without setting Visible or raising MessageChanged, so the new text only
    ''' appears at the next repaint caused elsewhere.
    ''' </summary>
    Public Shared Sub SetTextWithoutUpdate(ByVal NewMessageText As String)
        _MessageText = NewMessageText
    End Sub

    Public Shared ReadOnly Property ProgressBarValue As Single
        Get
            Return _ProgressBarValue
        End Get
    End Property

    Public Shared ReadOnly Property ProgressBarVisible As Boolean
        Get
            Return _ProgressBarVisible
        End Get
    End Property


    Private Shared _TextColor As Color
    Public Shared ReadOnly Property TextColor As Color
        Get
            Return _TextColor
        End Get
    End Property

    Private Shared _TextFont As Font
    Public Shared ReadOnly Property TextFont As Font
        Get
            Return _TextFont
        End Get
    End Property

#End Region

#Region "Update"
    ''' <summary>
    ''' Raised after every Update overload and after Clear, with no arguments; handlers read the
    ''' shared properties instead.
    ''' </summary>
    Public Shared Event MessageChanged()
    Public Shared Sub Initialize(ByVal NewTextColor As Color, ByVal NewTextFont As Font)
        _TextColor = NewTextColor
        _TextFont = NewTextFont
    End Sub


    Public Shared Sub Update(ByVal NewMessageText As String)
        _MessageText = NewMessageText
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub


    ''' <summary>
    ''' The range check runs before any field is written, so a rejected value such as 120 leaves the
    ''' previous state untouched and raises no event.
    ''' </summary>
    Public Shared Sub Update(ByVal NewProgressBarValue As Single)
        If NewProgressBarValue < 0 OrElse NewProgressBarValue > 100 Then
            Throw New ArgumentOutOfRangeException("NewProgressBarValue", NewProgressBarValue, "ProgressBarValue muss zwischen 0 und 100 liegen.")
        End If

        _ProgressBarValue = NewProgressBarValue
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub

    Public Shared Sub Update(ByVal NewProgressBarVisible As Boolean)
        _ProgressBarVisible = NewProgressBarVisible
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub

    Public Shared Sub Update(ByVal NewMessageText As String, ByVal NewProgressBarValue As Single)
        If NewProgressBarValue < 0 OrElse NewProgressBarValue > 100 Then
            Throw New ArgumentOutOfRangeException("NewProgressBarValue", NewProgressBarValue, "ProgressBarValue muss zwischen 0 und 100 liegen.")
        End If

        _MessageText = NewMessageText
        _ProgressBarValue = NewProgressBarValue
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub


    Public Shared Sub Update(ByVal NewProgressBarValue As Single, ByVal NewProgressBarVisible As Boolean)
        If NewProgressBarValue < 0 OrElse NewProgressBarValue > 100 Then
            Throw New ArgumentOutOfRangeException("NewProgressBarValue", NewProgressBarValue, "ProgressBarValue muss zwischen 0 und 100 liegen.")
        End If

        _ProgressBarValue = NewProgressBarValue
        _ProgressBarVisible = NewProgressBarVisible
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub

    ''' <summary>
    ''' Takes no bar value, so there is no range check and the stored bar value is kept as it is.
    ''' </summary>
    Public Shared Sub Update(ByVal NewMessageText As String, ByVal NewProgressBarVisible As Boolean)

        _MessageText = NewMessageText
        _ProgressBarVisible = NewProgressBarVisible
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub


    Public Shared Sub Update(ByVal NewMessageText As String, ByVal NewProgressBarValue As Single, ByVal NewProgressBarVisible As Boolean)
        If NewProgressBarValue < 0 OrElse NewProgressBarValue > 100 Then
            Throw New ArgumentOutOfRangeException("NewProgressBarValue", NewProgressBarValue, "ProgressBarValue muss zwischen 0 und 100 liegen.")
        End If

        _MessageText = NewMessageText
        _ProgressBarValue = NewProgressBarValue
        _ProgressBarVisible = NewProgressBarVisible
        _Visible = True

        RaiseEvent MessageChanged()
    End Sub

    ''' <summary>
    ''' Hiding is signalled by Visible becoming False; the event still fires so listeners can
    ''' repaint without the overlay.
    ''' </summary>
    Public Shared Sub Clear()
        _MessageText = Nothing
        _ProgressBarValue = 0
        _ProgressBarVisible = False
        _Visible = False

        RaiseEvent MessageChanged()
    End Sub
#End Region

#Region "Draw"
    ''' <summary>
    ''' Anti-aliasing is switched on only for this drawing, and the caller's smoothing mode is
    ''' restored at the end.
    ''' </summary>
    Public Shared Sub DrawToGraphics(ByVal g As Graphics)
        Dim OldSmoothingMode As Drawing2D.SmoothingMode = g.SmoothingMode
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Fortschrittsbalken zeichnen
        If _ProgressBarVisible Then
            Using P As New Pen(_TextColor)
                ' The outline is 100 px wide, so the stored value maps straight to filled pixels:
                ' a value of 35 fills 35 of the 100 px.
                g.DrawRectangle(P, 20, 20, 100, 20)
            End Using

            Using B As New SolidBrush(_TextColor)
                g.FillRectangle(B, 20, 20, _ProgressBarValue, 20)
            End Using
        End If

        ' Nachricht zeichnen
        If Not _MessageText = Nothing Then
            Using B As New SolidBrush(_TextColor)
                g.DrawString(_MessageText, _TextFont, B, 140, 30 - g.MeasureString(_MessageText, _TextFont).Height / 2)
            End Using
        End If

        g.SmoothingMode = OldSmoothingMode
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Disposes the font, so Initialize must be called again before another DrawToGraphics; the
    ''' Visible flag is not reset here.
    ''' </summary>
    Public Shared Sub Dispose()
        _MessageText = Nothing
        _ProgressBarValue = 0
        _ProgressBarVisible = Nothing
        _TextColor = Nothing
        _TextFont.Dispose()
        _TextFont = Nothing
    End Sub
#End Region

End Class
End Namespace
