' Wraps a ToolStripComboBox whose list holds a set of fixed leading entries followed by a
' replaceable list of items, each turned into display text by its own converter. Selection changes
' from the user or from TrySetIndex are passed on as IndexChanged, and PreviousIndex records the
' selection that came before each such change. SetItems and TrySetIndexWithoutApplying detach the
' handler while they work, so their own changes raise no IndexChanged.
Namespace BriteTra

    Public Class TSCBHelper(Of TFixed, TList)

        Public Event IndexChanged()

        Private TSCB As ToolStripComboBox

        Private FixedConverter As Func(Of TFixed, String)
        Private ListConverter As Func(Of TList, String)

        Private FixedEntries() As TFixed

        ''' <summary>
        ''' Starts empty, so until SetItems is called the bounds in TrySetIndex count only the fixed
        ''' entries.
        ''' </summary>
        Private Items() As TList = {}

        Public ReadOnly Property SelectedIndex As Integer
            Get
                Return TSCB.SelectedIndex
            End Get
        End Property

        ''' <summary>
        ''' Stays -1 until a selection change has been observed or SetItems makes the first
        ''' selection.
        ''' </summary>
        Private _PreviousIndex As Integer = -1
        Public ReadOnly Property PreviousIndex As Integer
            Get
                Return _PreviousIndex
            End Get
        End Property

        Public Sub New(NewTSCB As ToolStripComboBox, NewFixedEntries() As TFixed, NewFixedConverter As Func(Of TFixed, String), NewListConverter As Func(Of TList, String))
            TSCB = NewTSCB
            AddHandler TSCB.SelectedIndexChanged, AddressOf ReRaiseEvent_IndexChanged
            FixedEntries = NewFixedEntries
            FixedConverter = NewFixedConverter
            ListConverter = NewListConverter
        End Sub

        Public Sub SetItems(NewItems() As TList)
            ' Clearing and refilling the list changes the selection, so the handler is detached to
            ' stop those changes from raising IndexChanged or moving PreviousIndex.
            RemoveHandler TSCB.SelectedIndexChanged, AddressOf ReRaiseEvent_IndexChanged
            Items = NewItems
            ' This local hides the property and keeps the combo box selection from before Clear
            ' resets it.
            Dim PreviousIndex As Integer = TSCB.SelectedIndex
            TSCB.Items.Clear()
            For Each NewFixedEntry In FixedEntries
                TSCB.Items.Add(FixedConverter.Invoke(NewFixedEntry))
            Next
            For Each NewItem In Items
                TSCB.Items.Add(ListConverter.Invoke(NewItem))
            Next
            If (PreviousIndex = -1) Then
                ' On the first fill this selects the first entry and sets the previous index
                ' directly, because no event runs while the handler is detached.
                TSCB.SelectedIndex = 0
                _PreviousIndex = 0
            ElseIf (PreviousIndex < FixedEntries.Length + Items.Length) Then
                TSCB.SelectedIndex = PreviousIndex
            ElseIf (Items.Length = 0) Then
                TSCB.SelectedIndex = FixedEntries.Length - 1
            Else
                TSCB.SelectedIndex = FixedEntries.Length
            End If
            AddHandler TSCB.SelectedIndexChanged, AddressOf ReRaiseEvent_IndexChanged
        End Sub

        Public Sub TrySetIndex(NewIndex As Integer)
            ' Only the upper end is clamped, so with one fixed entry and three items a request for
            ' 10 becomes 3.
            If (NewIndex < FixedEntries.Length + Items.Length) Then
                TSCB.SelectedIndex = NewIndex
            Else
                TSCB.SelectedIndex = FixedEntries.Length + Items.Length - 1
            End If
        End Sub
        ''' <summary>
        ''' Changes the selection without raising IndexChanged and without updating PreviousIndex.
        ''' </summary>
        Public Sub TrySetIndexWithoutApplying(NewIndex As Integer)
            RemoveHandler TSCB.SelectedIndexChanged, AddressOf ReRaiseEvent_IndexChanged
            TrySetIndex(NewIndex)
            AddHandler TSCB.SelectedIndexChanged, AddressOf ReRaiseEvent_IndexChanged
        End Sub

        Private Sub ReRaiseEvent_IndexChanged(sender As Object, e As EventArgs)
            ' Handlers still see PreviousIndex as the index before this change, because it is
            ' updated only after they run.
            RaiseEvent IndexChanged()
            _PreviousIndex = TSCB.SelectedIndex
        End Sub

    End Class

End Namespace
