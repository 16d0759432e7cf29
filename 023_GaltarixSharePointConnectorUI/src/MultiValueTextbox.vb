' Turns a RichTextBox into an editor for a list of values separated by separator characters
' (semicolon by default), with each text segment mirrored as an Item in an ItemCollection.
' OnTextChanged rebuilds the item list by splitting the text. OnKeyUp raises Suggestions with the
' word under the caret so the host can supply candidate Items, which are shown in a list inside a
' drop-down below or above the box. Choosing a candidate with a click, Enter or Tab replaces that
' segment's text and Item and marks it Valid. On validation, blank and duplicate items are dropped
' and UpdateText redraws the text, coloring Invalid items with InvalidColor; the caret maps to an
' item index by counting separators before SelectionStart, so text order and item order must stay
' aligned.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

Public Class MultiValueTextBox
  Inherits RichTextBox


  ''' <summary>
  ''' Every member forwards straight to a private List, so indexing and ordering follow List(Of
  ''' Item), and Contains, IndexOf and Remove compare through Item.Equals.
  ''' </summary>
  Public Class ItemCollection
    Implements IList(Of Item)

    Public Sub New(ByVal owner As MultiValueTextBox)
      _multiValueTextBox = owner
    End Sub

    Private _items As New List(Of MultiValueTextBox.Item)
    Private _multiValueTextBox As MultiValueTextBox

    Public Sub Add(ByVal item As Item) Implements System.Collections.Generic.ICollection(Of Item).Add
      _items.Add(item)
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of Item).Clear
      _items.Clear()
    End Sub

    Public Function Contains(ByVal item As Item) As Boolean Implements System.Collections.Generic.ICollection(Of Item).Contains
      Return _items.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As Item, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of Item).CopyTo
      _items.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of Item).Count
      Get
        Return _items.Count
      End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of Item).IsReadOnly
      Get
        Return False
      End Get
    End Property

    Public Function Remove(ByVal item As Item) As Boolean Implements System.Collections.Generic.ICollection(Of Item).Remove
      Return _items.Remove(item)
    End Function


    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Item) Implements System.Collections.Generic.IEnumerable(Of Item).GetEnumerator
      Return _items.GetEnumerator
    End Function

    Public Function IndexOf(ByVal item As Item) As Integer Implements System.Collections.Generic.IList(Of Item).IndexOf
      Return _items.IndexOf(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As Item) Implements System.Collections.Generic.IList(Of Item).Insert
      _items.Insert(index, item)

    End Sub

    Default Public Property Item(ByVal index As Integer) As Item Implements System.Collections.Generic.IList(Of Item).Item
      Get
        Return _items(index)
      End Get
      Set(ByVal value As Item)
        _items(index) = value
      End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of Item).RemoveAt
      _items.RemoveAt(index)
    End Sub

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return _items.GetEnumerator()
    End Function

  End Class


  ''' <summary>
  ''' Prefix is filled in before the event is raised, and handlers fill in Suggestions or
  ''' TooManyResults; if TooManyResults stays False and Suggestions stays Nothing, the drop-down is
  ''' left exactly as it was.
  ''' </summary>
  Public Class SuggestionEventArgs

    Public Property Prefix() As String
    Public Property Suggestions() As List(Of Item)
    Public Property TooManyResults() As Boolean
  End Class

  ''' <summary>
  ''' Value is the text shown in the box, while ToString prefers a non-empty AutoCompleteValue, so
  ''' the suggestion list shows AutoCompleteValue. New items start as Dirty.
  ''' </summary>
  Public Class Item
    Implements IEquatable(Of MultiValueTextBox.Item)

    Property Value() As String
    Property AutoCompleteValue() As String
    Property Status() As ItemStatus = ItemStatus.Dirty
    Property AssociatedObject() As Object '''This property simply holds a reference to an associated object. This can facilitate binding.
      Get
        Return _AssociatedObject
      End Get
      Set(ByVal value As Object)
        _AssociatedObject = value
      End Set
    End Property

    Property Message() As String

    Private _AssociatedObject As Object

    Public Overrides Function ToString() As String
      If (Not String.IsNullOrEmpty(AutoCompleteValue)) Then
        Return AutoCompleteValue
      Else
        Return Value
      End If
    End Function

    ''' <summary>
    ''' Equality needs both items to have an AssociatedObject and both AutoCompleteValue and Value
    ''' to match, so items with no associated object never match anything in Contains, IndexOf or
    ''' Remove.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As Item) As Boolean Implements IEquatable(Of Item).Equals
      If (AssociatedObject Is Nothing OrElse other.AssociatedObject Is Nothing) Then
        Return False
      End If

      If (AutoCompleteValue = other.AutoCompleteValue And Value = other.Value) Then
        Return True
      Else
        Return False
      End If
    End Function

  End Class

  Public Enum ItemStatus
    Valid
    Invalid
    Dirty
    ' Names the validation form uses: a value not found is shown as invalid; a typed value is dirty.
    NotFound = Invalid
    Typed = Dirty
  End Enum


  Public Event Suggestions(ByVal args As SuggestionEventArgs)
  Public Event ItemSelectionChanged(ByVal args As EventArgs)

  ''' <summary>
  ''' OnTextChanged and OnValidating replace _items with a new collection, so a reference taken
  ''' earlier stops tracking the box's contents.
  ''' </summary>
  Public ReadOnly Property Items() As ItemCollection
    Get
      Return _items
    End Get
  End Property

  ''' <summary>
  ''' Any of these characters splits the text, but only element 0 is written when text is rebuilt or
  ''' a separator is appended, so the array needs at least one character.
  ''' </summary>
  Public Property Seperators() As Char()
    Get
      Return _seperators
    End Get
    Set(ByVal value As Char())
      _seperators = value
    End Set
  End Property

  ''' <summary>
  ''' Items are joined with the first separator plus a space, so items "a" and "b" give "a; b". The
  ''' in-progress flag stops OnTextChanged from parsing the text back into items while it is being
  ''' written.
  ''' </summary>
  Public Sub UpdateText()
    _isUpdateTextInProgress = True
    Me.Text = String.Empty

    For Each item As Item In _items
      If (Text <> String.Empty) Then
        Me.AppendText(Seperators(0) & " ")
      End If
      ' SelectionColor at the end of the text sets the color of the text appended next. It is
      ' reset afterwards so the separators that follow use ForeColor.
      Me.SelectionColor = IIf(item.Status = ItemStatus.Invalid, InvalidColor, ForeColor)
      Me.AppendText(item.Value)
      Me.SelectionColor = Me.ForeColor
    Next
    _isUpdateTextInProgress = False
  End Sub


  ''' <summary>
  ''' Set on the first ShowDropdown call so the list box host is added to the drop-down only once.
  ''' </summary>
  Private _isListBoxAdded As Boolean = False
  ''' <summary>
  ''' Text seen at the last key-up that refreshed suggestions, compared in OnKeyUp so that keys
  ''' which don't edit the text don't query again.
  ''' </summary>
  Private _formerValue As String
  Private _items As New ItemCollection(Me)
  Private _seperators() As Char = {";"c}
  Private _isUpdateTextInProgress As Boolean = False
  ''' <summary>
  ''' Item index at the previous key press, used by OnKeyPress to notice when the caret has moved
  ''' into another segment.
  ''' </summary>
  Private _formerIndex As Integer = 0
  ''' <summary>
  ''' Last item reported through ItemSelectionChanged, compared by reference.
  ''' </summary>
  Private _prevItem As Item
  Private WithEvents _dropDown As New ResizableToolStripDropDown

  ''' <summary>
  ''' Caps the number of visible rows in the suggestion list.
  ''' </summary>
  Private Const DefaultMaxItems As Integer = 10


  ''' <summary>
  ''' The drop-down is sized to the list box, which DisplayMatchItems has already sized. Focus is
  ''' returned to the text box after Show so typing goes on in the box.
  ''' </summary>
  Private Sub ShowDropdown()
    If (Not _isListBoxAdded) Then
      _isListBoxAdded = True
      Dim listHost As New ToolStripControlHost(_listBox)
      listHost.AutoSize = False
      listHost.Margin = Padding.Empty
      listHost.Padding = Padding.Empty
      _dropDown.Items.Add(listHost)
    End If
    _dropDown.Size = _listBox.Size

    ' The list opens above when opening below would pass the primary screen's bottom; for example,
    ' a top at Y 900 plus height 20 plus a list of 164 gives 1084, which is past a bottom of 1080.
    ' When it opens below and was already showing below, it is left where it is. When it was shown
    ' above before, it is shown again so it moves below.
    If ((PointToScreen(Point.Empty).Y + Me.Height + _dropDown.Size.Height) > Screen.PrimaryScreen.Bounds.Bottom) Then
      _dropDown.Show(Me, New Point(0, 0), ToolStripDropDownDirection.AboveRight)
      formerPositionAbove = True
      Me.Focus()
    Else
      If (formerPositionAbove) Then
        _dropDown.Show(Me, New Point(0, Me.Height), ToolStripDropDownDirection.BelowRight)
      ElseIf (Not _dropDown.Visible) Then
        _dropDown.Show(Me, New Point(0, Me.Height), ToolStripDropDownDirection.BelowRight)
      End If
      formerPositionAbove = False
      Me.Focus()
    End If
  End Sub


  Private Sub _listBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _listBox.MouseDown

    '''DropDown Control interferes with the mouse_click events. It steals focus in the mouse_down(). Need to catch the mouse_down and restore focus
    If (Not _listBox.Bounds.Contains(e.Location)) Then
      _dropDown.Close()
    End If

  End Sub


  Public Function GetCurrentIndex() As Integer


    '''Get the index of the Item currently being modified
    Dim currentIndex As Integer
    ' Counts the separators before the caret. In "a; b; c" with the caret at 4, the text "a; b"
    ' splits into 2 parts, so the index is 1.
    currentIndex = Text.Substring(0, Me.SelectionStart).Split(Seperators).Count - 1
    Return currentIndex

  End Function

  Public Function GetCurrentValue() As String
    Return Text.Split(Seperators)(GetCurrentIndex).Trim
  End Function

  ''' <summary>
  ''' Searches back from the character before the caret for each separator, keeps the nearest one,
  ''' and returns the position just after it, or 0 when there is none; in "a; bob; c" with the caret
  ''' at 5 it finds ";" at 1 and returns 2.
  ''' </summary>
  Private Function GetStartPosition() As Integer
    Dim currentText As String = Text
    Dim currentCursor As Integer = Me.SelectionStart

    Dim firstSeperatorPosition As Integer = -1
    Dim currentSeperatorPosition As Integer = -1

    For Each seperator As Char In Seperators
      currentSeperatorPosition = currentText.LastIndexOf(seperator, IIf(currentCursor < 1, 0, currentCursor - 1))
      If (currentSeperatorPosition > firstSeperatorPosition) Then
        firstSeperatorPosition = currentSeperatorPosition
      End If
    Next
    firstSeperatorPosition = IIf(firstSeperatorPosition = -1, 0, firstSeperatorPosition + 1)
    Return firstSeperatorPosition
  End Function

  ''' <summary>
  ''' Returns the nearest separator at or after the caret, or the text length when there is none; in
  ''' "a; bob; c" with the caret at 5 this is 6.
  ''' </summary>
  Private Function GetEndPosition() As Integer
    Dim currentText As String = Text
    Dim currentCursor As Integer = Me.SelectionStart

    Dim lastSeperatorPosition As Integer = currentText.Length
    Dim currentSeperatorPosition As Integer = currentText.Length

    For Each seperator As Char In Seperators
      currentSeperatorPosition = currentText.IndexOf(seperator, currentCursor)

      If (currentSeperatorPosition < lastSeperatorPosition) Then
        If (currentSeperatorPosition > -1) Then
          lastSeperatorPosition = currentSeperatorPosition
        End If
      End If
    Next
    lastSeperatorPosition = IIf(lastSeperatorPosition = -1, currentText.Length, lastSeperatorPosition)

    Return lastSeperatorPosition

  End Function


  ''' <summary>
  ''' Takes the segment between the start and end positions and drops its leading spaces, so the
  ''' example above yields "bob". A negative span is clamped to an empty word.
  ''' </summary>
  Private Function GetWord() As String
    Dim currentText As String = Text
    Dim currentIndex As Integer = Me.SelectionStart
    Dim lastPosition As Integer = GetStartPosition()
    Dim nextPosition As Integer = GetEndPosition()
    Dim length = IIf(nextPosition - lastPosition < 0, 0, nextPosition - lastPosition)


    Return currentText.Substring(lastPosition, length).TrimStart()
  End Function


  ''' <summary>
  ''' The selected span includes the space that follows the previous separator, so a single space is
  ''' put back before the new value except in the first segment.
  ''' </summary>
  Private Sub InsertWord(ByVal newTag As String)

    Dim currentText As String = Text
    Dim currentIndex As Integer = Me.SelectionStart
    Dim lastPosition As Integer = GetStartPosition()
    Dim nextPosition As Integer = GetEndPosition()

    '''Select the word to be replaced and replace it with the new tag
    Me.Select(lastPosition, nextPosition - lastPosition)

    If (lastPosition > 0) Then
      Me.SelectedText = " " & newTag
    Else
      Me.SelectedText = newTag
    End If

  End Sub

  Private Sub UpdateListBox()

    Dim word As String

    word = GetWord()

    If (String.IsNullOrEmpty(word)) Then
      _dropDown.Close()
    Else
      ShowSuggestions(word)
    End If
  End Sub

  ''' <summary>
  ''' Handlers run synchronously inside RaiseEvent, so args holds their answer on the next line.
  ''' </summary>
  Private Sub ShowSuggestions(ByVal word As String)

    Dim matchItems As List(Of Item)
    Dim args As New SuggestionEventArgs

    args.Prefix = word
    RaiseEvent Suggestions(args)

    If (Not args.TooManyResults) Then

      If (args.Suggestions Is Nothing) Then
        Exit Sub
      End If

      ' Candidates equal to an item already in the box are left out, so an item that is already
      ' chosen is not offered again.
      matchItems = args.Suggestions.FindAll(Function(x) Not _items.Contains(x))
    Else
      matchItems = Nothing
    End If

    DisplayMatchItems(matchItems, args.TooManyResults)
  End Sub

  ''' <summary>
  ''' An empty match list closes the drop-down. Too many results show one disabled row, and because
  ''' the list is disabled, Tab and InsertListBoxSelectedItem do nothing with that row.
  ''' </summary>
  Private Sub DisplayMatchItems(ByVal matches As List(Of Item), ByVal tooManyResults As Boolean)

    If (tooManyResults OrElse matches.Count > 0) Then


      _listBox.Items.Clear()

      If (tooManyResults) Then
        _listBox.Items.Add(My.Resources.TooManyResults)
        _listBox.Enabled = False
      Else
        matches.ForEach(Sub(x) _listBox.Items.Add(x))
        _listBox.Enabled = True
        ' A single match is preselected so Enter or Tab accepts it at once.
        If (matches.Count = 1) Then
          _listBox.SelectedIndex = 0
        End If
      End If
      _listBox.Height = 0
      _listBox.Width = Me.Width

      ' Rows are capped at DefaultMaxItems, and 4 pixels are added for the border; 3 rows of
      ' height 13 give 43, and 15 matches give 10 rows, which is 134.
      Dim size As Integer = If((_listBox.Items.Count < DefaultMaxItems), _listBox.Items.Count, DefaultMaxItems)

      _listBox.Height = _listBox.ItemHeight * size + 4
      ShowDropdown()
    Else
      _dropDown.Close()
    End If

  End Sub


  ''' <summary>
  ''' Recolors the whole current segment to ForeColor, so text typed or pasted into a segment shown
  ''' in InvalidColor loses that color. The caret is then restored with a zero-length selection.
  ''' </summary>
  Private Sub ChangeColorToDefault()
    Dim currentCursor As Integer = Me.SelectionStart
    Dim startposition As Integer
    Dim endPosition As Integer
    startposition = GetStartPosition()
    endPosition = GetEndPosition()

    Me.Select(startposition, endPosition - startposition)
    Me.SelectionColor = Me.ForeColor
    Me.Select(currentCursor, 0)

  End Sub

  Private Sub InsertListBoxSelectedItem()

    If (_listBox.SelectedItem IsNot Nothing AndAlso _listBox.Enabled) Then

      ' The item is placed before the text is edited. The OnTextChanged rebuild run by InsertWord
      ' then finds a matching Value at that index and keeps this object, with its
      ' AssociatedObject, instead of making a new Dirty item.
      If (_items.Count = 0) Then
        _items.Add(CType(_listBox.SelectedItem, Item))
      Else
        _items.Item(GetCurrentIndex) = CType(_listBox.SelectedItem, Item)
      End If

      InsertWord(CType(_listBox.SelectedItem, Item).Value)

      ' After the insert the caret sits at the end of the new word, so SelectedItem resolves to
      ' the item just placed.
      SelectedItem.Status = ItemStatus.Valid

      _dropDown.Close()
      _formerValue = Text()
      ' Appends the first separator and a space unless the trimmed text already ends in a
      ' separator, which gets the box ready for the next value.
      If (Not Me.Seperators.Contains(Me.Text().Trim()(Me.Text().Trim().Length - 1))) Then
        Me.AppendText(Seperators(0) & " ")
      End If

      Me.Focus()
    End If

  End Sub

  ''' <summary>
  ''' An empty prefix asks the Suggestions handler for candidates without any filter text, which is
  ''' used by Alt+Up, Alt+Down and F4.
  ''' </summary>
  Private Sub DisplayAllItems()
    ShowSuggestions(String.Empty)

  End Sub

  Private Sub _listBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _listBox.Click

    InsertListBoxSelectedItem()
  End Sub

  ''' <summary>
  ''' Hovering selects the row under the pointer, so the click that follows inserts the row that is
  ''' hovered.
  ''' </summary>
  Private Sub _listBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _listBox.MouseMove
    Dim currentIndex As Integer
    Dim currentPoint As Point
    currentPoint = _listBox.PointToClient(Control.MousePosition)
    currentIndex = _listBox.IndexFromPoint(currentPoint)
    If (currentIndex <> ListBox.NoMatches) Then
      _listBox.SelectedItem = _listBox.Items.Item(currentIndex)
    End If
  End Sub

  ''' <summary>
  ''' While the drop-down is open, Tab counts as an input key, so it reaches OnKeyDown instead of
  ''' moving focus to the next control.
  ''' </summary>
  Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
    Select Case keyData

      Case Keys.Tab
        If (_dropDown.Visible) Then
          Return True
        Else
          Return MyBase.IsInputKey(keyData)
        End If

      Case Else
        Return MyBase.IsInputKey(keyData)
    End Select
  End Function

  ''' <summary>
  ''' Escape and Enter are taken over only while the drop-down is open; at other times they get the
  ''' default dialog-key handling.
  ''' </summary>
  Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

    If (keyData = Keys.Escape AndAlso _dropDown.Visible) Then
      _dropDown.Close()
      Return True
    ElseIf (keyData = Keys.Enter AndAlso _dropDown.Visible) Then
      InsertListBoxSelectedItem()
      Return True
    End If

    Return MyBase.ProcessDialogKey(keyData)
  End Function


  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    MyBase.OnKeyDown(e)

    Select Case e.KeyCode
      Case Keys.Tab
        ' The first Tab with nothing selected highlights the first row, and a second Tab accepts
        ' it.
        If (_dropDown.Visible AndAlso _listBox.Enabled) Then

          If (_listBox.SelectedItem Is Nothing) Then
            _listBox.SelectedIndex = 0
          Else
            InsertListBoxSelectedItem()
          End If
          e.Handled = True
        End If

      Case Keys.Down
        If (_dropDown.Visible AndAlso _listBox.Enabled AndAlso Not e.Alt) Then
          If (_listBox.SelectedIndex < _listBox.Items.Count - 1) Then
            _listBox.SelectedIndex += 1
          End If
        End If
        If (e.Alt) Then
          If (Not _dropDown.Visible) Then
            DisplayAllItems()
          Else
            _dropDown.Close()
          End If
        End If

        ' Up and Down are always marked handled, so the caret never moves between lines of the
        ' box.
        e.Handled = True

      Case Keys.Up
        If (_dropDown.Visible AndAlso Not e.Alt) Then
          If (_listBox.SelectedIndex > 0) Then
            _listBox.SelectedIndex -= 1
          End If
        End If
        If (e.Alt) Then
          If (Not _dropDown.Visible) Then
            DisplayAllItems()
          Else
            _dropDown.Close()
          End If
        End If
        e.Handled = True

      Case Keys.F4
        If (Not _dropDown.Visible) Then
          DisplayAllItems()
        Else
          _dropDown.Close()
        End If
        e.Handled = True

      Case Keys.V
        ' The clipboard is rewritten with only its "Text" data before the paste goes ahead, so
        ' rich content is pasted as plain text. The segment is then reset to ForeColor.
        If (e.Control) Then
          Dim clipboardText As Object
          If (Clipboard.ContainsText()) Then
            clipboardText = Clipboard.GetData("Text")
            Clipboard.SetData("Text", clipboardText)
          End If
          ChangeColorToDefault()
        End If
    End Select

  End Sub

  Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
    MyBase.OnKeyPress(e)

    ' Typing a separator, or otherwise moving into another segment, closes the open suggestions.
    If (GetCurrentIndex() <> _formerIndex) Then
      _dropDown.Close()
    End If
    _formerIndex = GetCurrentIndex()

  End Sub
  Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
    MyBase.OnKeyUp(e)

    ' Suggestions are refreshed only when the text changed since the last refresh, so arrow keys
    ' and modifier keys don't raise Suggestions.
    If (Text() <> _formerValue) Then
      _formerValue = Text()
      UpdateListBox()
    End If
  End Sub

  ''' <summary>
  ''' Records whether the drop-down was last opened above the box, so ShowDropdown knows to move it
  ''' when it next opens below.
  ''' </summary>
  Private formerPositionAbove As Object = False

  Private _InvalidColor As Color

  ''' <summary>
  ''' Color that UpdateText gives to items whose Status is Invalid.
  ''' </summary>
  Public Property InvalidColor() As Color
    Set(ByVal Value As Color)
      _InvalidColor = Value
    End Set
    Get
      Return _InvalidColor
    End Get
  End Property


  Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

    Dim txt As String = Text()
    ' Tab characters are removed one per change. Setting SelectedText raises this handler again on
    ' the text without the tab, and the outer call then goes on with that same text.
    Dim tabPosition As Integer = txt.IndexOf(Chr(9))

    If (tabPosition > -1) Then
      Me.Select(tabPosition, 1)
      Me.SelectedText = ""
    End If

    ' During UpdateText the handler returns before the base call, so no TextChanged event is
    ' raised while the text is being rebuilt.
    If (_isUpdateTextInProgress) Then
      Exit Sub
    End If

    If (Text() = "") Then
      _items.Clear()
      MyBase.OnTextChanged(e)
      Exit Sub
    End If

    Dim tempItems As New ItemCollection(Me)

    For i As Integer = 0 To Text().Split(Seperators).Length - 1
      Dim strItem As String = Text().Split(Seperators)(i).Trim
      Dim item As Item = Nothing
      ' Items are matched by position, and an existing item is kept only when its Value equals the
      ' trimmed segment. Turning "a; c" into "a; b; c" keeps "a", but "b" and "c" become new Dirty
      ' items.
      If (_items.Count >= (i + 1)) Then
        '''item exists, check if the value has been modified.

        If (_items(i) IsNot Nothing AndAlso _items(i).Value = strItem) Then
          item = _items(i)
        Else
          item = New Item
          item.Value = strItem
          item.Status = ItemStatus.Dirty
        End If

      Else
        item = New Item
        item.Value = strItem
        item.Status = ItemStatus.Dirty

      End If

      tempItems.Add(item)

    Next

    _items = tempItems
    ChangeColorToDefault()
    MyBase.OnTextChanged(e)

  End Sub

  ''' <summary>
  ''' Empty values, such as the segment after a trailing "; ", are dropped first. Duplicates are
  ''' then removed through Contains, so only items that have associated objects and equal values are
  ''' merged.
  ''' </summary>
  Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
    MyBase.OnValidating(e)

    'Remove blank rows
    Dim tempItems As New ItemCollection(Me)
    For Each item As Item In _items
      If (Not String.IsNullOrEmpty(item.Value)) Then
        tempItems.Add(item)
      End If
    Next

    _items = tempItems

    'Remove duplicates
    tempItems = New ItemCollection(Me)
    For Each item As Item In _items
      If (Not tempItems.Contains(item)) Then
        tempItems.Add(item)
      End If
    Next
    _items = tempItems


    ' UpdateText is skipped while the drop-down holds focus, so a selection in progress is not
    ' disturbed by the text being rewritten.
    If (_dropDown.ContainsFocus) Then
      '''Drop down has the focus. Donot do anything. User was in the process of making a selection
    Else
      UpdateText()
      _dropDown.Close()
    End If
  End Sub

  <Browsable(False)> _
  Public Property SelectedItem() As Item
    Get
      Dim currentIndex As Integer

      ' Returns the item at the caret's segment index, or Nothing when the caret is in a segment
      ' past the last item.
      currentIndex = Text.Substring(0, Me.SelectionStart).Split(_seperators).Length - 1

      If (currentIndex < _items.Count) Then
        Return _items.Item(currentIndex)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As Item)
      ' The setter moves the caret to the separator that ends the item's segment, or to the end of
      ' the text. For index 1 in "a; b; c", the loop finds ";" at 1 and then at 4, so the caret
      ' goes to 4.
      Dim index As Integer = _items.IndexOf(value)
      Dim seperatorIndex As Integer = 0
      For i As Integer = 0 To index
        seperatorIndex = Text.IndexOfAny(_seperators, seperatorIndex + 1)
      Next

      Me.SelectionStart = IIf(seperatorIndex = -1, Text.Length, seperatorIndex)

    End Set
  End Property

  Protected Overrides Sub OnSelectionChanged(ByVal e As System.EventArgs)
    MyBase.OnSelectionChanged(e)

    ' The event fires only when the caret lands in a different Item object than last time. Moving
    ' within one segment, or into a segment with no item, raises nothing.
    If (Not IsNothing(SelectedItem)) Then
      If (_prevItem Is Nothing OrElse _prevItem IsNot SelectedItem) Then
        _prevItem = SelectedItem
        RaiseEvent ItemSelectionChanged(e)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Lets a containing form close the suggestion drop-down, for example when that form loses
  ''' activation.
  ''' </summary>
  Public Sub ContainerDeactivating()
    _dropDown.Close()
  End Sub
End Class
