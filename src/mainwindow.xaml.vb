' Runs a window with two editable lists, cast and crew, each an ObservableCollection bound to a
' ListView, where the user adds, edits, reorders, sorts, checks and copies entries. Data arrives
' from an exported XML file, from clipboard XML, from the temp-folder backup or a session file, or
' from messages on two XDMessaging channels, and each of these routes rebuilds the lists through
' ProcessCast or ProcessCrew, which call AddCast and AddCrew. Each item's CheckedChanged event is
' routed to HandleCheckedCast or HandleCheckedCrew, which may move the item to the
' checked/unchecked boundary and then rewrite the backup. The m_DontReorder flags turn that off
' during bulk checks. NumPuppeteers has to be kept in step by hand wherever cast entries are
' added, removed, edited or cleared.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Threading
Imports System.Xml
Imports Microsoft.Win32
Imports XDMessaging
Imports XDMessaging.Entities.Listeners

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Public Class MainWindow

  Private Const cRegKey As String = "Software\Solnovia Ixvaza\CastCrewCheck"
  ''' <summary>
  ''' Handles backups
  ''' </summary>
  Private ReadOnly m_Backup As New clsBackup
  ''' <summary>
  ''' Full path + backup file name
  ''' </summary>
  Private ReadOnly m_CastBackupName As String = Path.GetTempPath & "CastBackup.xml"
  ''' <summary>
  ''' Full path + backup file name
  ''' </summary>
  Private ReadOnly m_CrewBackupName As String = Path.GetTempPath & "CrewBackup.xml"
  ''' <summary>
  ''' Contains list of cast members
  ''' </summary>
  Private ReadOnly m_CastCollection As New ObservableCollection(Of clsCast)
  ''' <summary>
  ''' Contains list of crewmembers
  ''' </summary>
  Private ReadOnly m_CrewCollection As New ObservableCollection(Of clsCrew)
  ''' <summary>
  ''' Common stuff
  ''' </summary>
  Private WithEvents m_Common As New clsCommon
  ''' <summary>
  ''' Warning timer
  ''' </summary>
  Private WithEvents m_WarningTimer As DispatcherTimer
  ''' <summary>
  ''' Number of puppeteers in the cast
  ''' </summary>
  Private m_NumPuppeteers As Integer = 0
  ''' <summary>
  ''' Trace window
  ''' </summary>
  Private m_TraceWindow As winTrace

  ''' <summary>
  ''' Supplies the listener created in MainWindow_Loaded; messages on the two channels registered
  ''' there end up pasted into the cast or crew list.
  ''' </summary>
  Private ReadOnly m_client As New XDMessagingClient
  ''' <summary>
  ''' Declared WithEvents so that the assignment in MainWindow_Loaded connects MessageReceived to
  ''' m_listener_MessageReceived without an explicit AddHandler.
  ''' </summary>
  Private WithEvents m_listener As IXDListener

  ''' <summary>
  ''' Win32 call that returns the system double-click interval in milliseconds.
  ''' </summary>
  Private Declare Function GetDoubleClickTime Lib "user32.dll" () As UInt32

  ''' <summary>
  ''' InitializeComponent must run before any named control is touched; the collections are bound to
  ''' the lists later, in Loaded and Activated.
  ''' </summary>
  Public Sub New()
    ' This call is required by the designer.
    InitializeComponent()

  End Sub


  ''' <summary>
  ''' Number of puppeteers
  ''' </summary>
  Private Property NumPuppeteers As Integer
    Get
      Return m_NumPuppeteers
    End Get
    Set(ByVal value As Integer)
      m_NumPuppeteers = value
      ' Every change to the count goes through this setter, so the puppeteer hint tracks it: shown
      ' while the count is above zero, collapsed at zero or below.
      If NumPuppeteers > 0 Then
        txtPuppeteer.Visibility = Windows.Visibility.Visible
      Else
        txtPuppeteer.Visibility = Windows.Visibility.Collapsed
      End If
    End Set
  End Property

  ''' <summary>
  ''' Appends a cast entry and connects its CheckedChanged to HandleCheckedCast, so later check
  ''' changes can reorder the list. Added is True for entries the user just created, which are then
  ''' scrolled to and selected; ProcessCast passes False so a bulk load does not move the selection
  ''' row by row. The puppeteer count is raised here, so cast placed in the collection without this
  ''' method leaves the count unchanged.
  ''' </summary>
  Private Sub AddCast(ByVal Cast As clsCast, ByVal Added As Boolean)

    Try
      m_CastCollection.Add(Cast)
      AddHandler Cast.CheckedChanged, AddressOf HandleCheckedCast
      If Added = True Then
        ' The entry was just appended, so it sits on the last row; ScrollIntoView needs the item
        ' object, which is taken from Items.
        Dim index As Integer = lstCast.Items.Count - 1
        lstCast.ScrollIntoView(lstCast.Items(index))
        lstCast.SelectedIndex = index
      End If
      If Cast.Puppeteer = True Then NumPuppeteers += 1
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' An InsertionIndex of -1 appends; any other value inserts at that position and pushes the
  ''' existing row down. The handler is connected before the item enters the list. Unlike AddCast it
  ''' neither selects nor scrolls, so callers do that themselves.
  ''' </summary>
  Private Sub AddCrew(ByVal Crew As clsCrew, InsertionIndex As Integer)

    Try
      AddHandler Crew.CheckedChanged, AddressOf HandleCheckedCrew
      If InsertionIndex = -1 Then
        m_CrewCollection.Add(Crew)
      Else
        m_CrewCollection.Insert(InsertionIndex, Crew)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Moves the selected cast row down one place by removing it and inserting it one index lower.
  ''' The test rejects both no selection (-1) and the last row. Example: with 5 rows and row 3
  ''' selected, the entry goes to index 4 and index 4 is selected. Removal drops the selection, so
  ''' it is set again.
  ''' </summary>
  Private Sub btnCastDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCastDown.Click

    Try
      Dim index As Integer = lstCast.SelectedIndex
      If index < lstCast.Items.Count - 1 AndAlso index >= 0 Then
        Dim Cast As clsCast = m_CastCollection(index)
        m_CastCollection.RemoveAt(index)
        m_CastCollection.Insert(index + 1, Cast)
        lstCast.SelectedIndex = index + 1
        lstCast.ScrollIntoView(lstCast.SelectedItem)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Mirror of the move-down handler; the single test rejects both row 0 and no selection (-1).
  ''' </summary>
  Private Sub btnCastUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCastUp.Click

    Try
      Dim index As Integer = lstCast.SelectedIndex
      If index > 0 Then
        Dim Cast As clsCast = m_CastCollection(index)
        m_CastCollection.RemoveAt(index)
        m_CastCollection.Insert(index - 1, Cast)
        lstCast.SelectedIndex = index - 1
        lstCast.ScrollIntoView(lstCast.SelectedItem)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Closing the window raises MainWindow_Closing, where the backup is deleted or kept and the
  ''' settings are saved.
  ''' </summary>
  Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Moves every selected crew row down one place and keeps the whole multi-selection.
  ''' </summary>
  Private Sub btnCrewDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCrewDown.Click
    Try
      If lstCrew.SelectedItems.Count > 0 Then
        ' Find indexes of all selected
        Dim indexes As New List(Of Integer)
        For Each crew As clsCrew In lstCrew.SelectedItems
          indexes.Add(m_CrewCollection.IndexOf(crew))
        Next
        ' Sorted, as selection order is click order, then walked from the last index back to the
        ' first.
        indexes.Sort()
        ' Walking from the bottom keeps one move from disturbing the next. Example: with rows 2
        ' and 3 selected, 3 goes to 4 and then 2 goes to 3. Going top-first would move 2 into slot
        ' 3, push the other item up to 2, and then move the wrong item.
        For i As Integer = indexes.Count - 1 To 0 Step -1
          Dim index As Integer = indexes(i)
          ' When the lowest selected row is already the last row, the loop ends before anything
          ' moves, so a selected block at the bottom stays where it is.
          If index > (m_CrewCollection.Count - 2) Then Exit For
          Dim Crew As clsCrew = m_CrewCollection(index)
          m_CrewCollection.RemoveAt(index)
          m_CrewCollection.Insert(index + 1, Crew)
          ' Removing the item deselects it, so it is added back to SelectedItems to keep the
          ' selection intact across the loop.
          lstCrew.SelectedItems.Add(Crew)
        Next
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Moves the single selected crew row to just below the last checked row other than itself,
  ''' skipping the rows in between. Example: with rows 0 and 1 checked and row 4 selected,
  ''' LastCheckedIndex is 1, so the entry is inserted and selected at 2. With no checked rows
  ''' LastCheckedIndex is -1, so the entry goes to row 0.
  ''' </summary>
  Private Sub btnCrewUpExpress()
    Try
      Dim index As Integer = lstCrew.SelectedIndex
      Dim LastCheckedIndex As Integer = FindLastCheckedCrew(index)
      If index > 0 AndAlso LastCheckedIndex < m_CrewCollection.Count - 1 Then
        Dim Crew As clsCrew = m_CrewCollection(index)
        m_CrewCollection.RemoveAt(index)
        m_CrewCollection.Insert(LastCheckedIndex + 1, Crew)
        lstCrew.SelectedIndex = LastCheckedIndex + 1
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Holding either Ctrl key switches to the express move instead of stepping one row up.
  ''' </summary>
  Private Sub btnCrewUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCrewUp.Click

    Try
      If Keyboard.IsKeyDown(Key.LeftCtrl) OrElse Keyboard.IsKeyDown(Key.RightCtrl) Then
        btnCrewUpExpress()     'Checked items will be ignored
        Return
      End If
      If lstCrew.SelectedItems.Count > 0 Then
        ' Find indexes of all selected
        Dim indexes As New List(Of Integer)
        For Each crew As clsCrew In lstCrew.SelectedItems
          indexes.Add(m_CrewCollection.IndexOf(crew))
        Next
        ' Process selected, from the top row down
        indexes.Sort()
        ' Processing in ascending order matters for the same reason as in the move-down handler.
        ' When the topmost selected row is already at 0, the loop ends at once and nothing moves,
        ' so a block at the top stays together.
        For Each index As Integer In indexes
          If index <= 0 Then Exit For
          Dim Crew As clsCrew = m_CrewCollection(index)
          m_CrewCollection.RemoveAt(index)
          m_CrewCollection.Insert(index - 1, Crew)
          lstCrew.SelectedItems.Add(Crew)
        Next
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub btnMinimize_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnMinimize.Click

    Try
      Me.WindowState = Windows.WindowState.Minimized
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Topmost is cleared while the modal dialog is open and set again afterwards only when the
  ''' on-top menu item is checked, so the window ends in the state the menu shows. The new divider
  ''' is created checked and passed to HandleCheckedCast, so it is placed the same way a newly
  ''' checked member is.
  ''' </summary>
  Private Sub cmnuAddCastDivider_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuAddCastDivider.Click
    Try
      Dim NewDivider As New winDivider(True)
      NewDivider.Owner = Me
      Me.Topmost = False
      If NewDivider.ShowDialog Then
        Dim Cast As New clsCast(NewDivider.Caption, NewDivider.DividerType)
        Cast.IsDivider = True
        Cast.IsChecked = True
        AddCast(Cast, True)
        HandleCheckedCast(Cast)
      End If
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' With assisted parsing on, a name dialog runs first, and a first name from it opens the editor
  ''' pre-filled; otherwise the editor opens empty. The new entry takes its checked state from the
  ''' CopyChecked setting before AddCast appends it, and HandleCheckedCast then places it.
  ''' </summary>
  Private Sub cmnuAddCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuAddCast.Click
    Try
      Me.Topmost = False
      Dim Cast As winCastEdit
      Dim ParsedName As New ucNameParser.s_ParsedName
      If clsSettings.AssistedParsing Then
        Dim ParserWin As New winAddName(True)
        ParserWin.Owner = Me
        If ParserWin.ShowDialog Then
          ParsedName = ParserWin.GetParsedName
        End If
      End If
      If ParsedName.First IsNot Nothing Then
        Cast = New winCastEdit(ParsedName)
      Else
        Cast = New winCastEdit
      End If
      Cast.Owner = Me
      If Cast.ShowDialog Then
        Dim NewCast As clsCast = Cast.Cast
        NewCast.IsChecked = clsSettings.CopyChecked
        AddCast(NewCast, True)
        HandleCheckedCast(NewCast)
      End If
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Placement follows the selected row. A divider of any type other than EndDivider is inserted at
  ''' the selected index and pushes that row down; an end divider goes one row after it. Example:
  ''' with row 2 selected, a group divider lands at 2 and an end divider at 3. The selected row's
  ''' credit type preselects the category in the dialog. With nothing selected the index stays 0.
  ''' </summary>
  Private Sub cmnuAddCrewDivider_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuAddCrewDivider.Click

    Try
      Me.Topmost = False
      Dim NewDivider As New winDivider(False)
      NewDivider.Owner = Me
      Dim InsertionIndex As Integer = 0
      If lstCrew.SelectedIndex >= 0 Then
        Dim Crew As clsCrew = m_CrewCollection(lstCrew.SelectedIndex)
        NewDivider.CrewCategory = Crew.CreditType
        InsertionIndex = lstCrew.SelectedIndex
      End If
      If NewDivider.ShowDialog Then
        Dim Crew As New clsCrew(NewDivider.Caption, NewDivider.DividerType)
        Crew.CreditType = NewDivider.CrewCategory
        Crew.IsDivider = True
        Crew.IsChecked = True
        If NewDivider.DividerType = clsCommon.eItemType.EndDivider Then
          InsertionIndex += 1
        End If
        AddCrew(Crew, InsertionIndex)
        HandleCheckedCrew(Crew)
        lstCrew.ScrollIntoView(lstCrew.Items(InsertionIndex))
        lstCrew.SelectedIndex = InsertionIndex
      End If
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The entry is appended with -1, its checked state is set from CopyChecked after its handler is
  ''' connected, and then the last row is scrolled to and selected.
  ''' </summary>
  Private Sub cmnuAddCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuAddCrew.Click

    Try
      Me.Topmost = False
      Dim Crew As winCrewEdit
      Dim ParsedName As New ucNameParser.s_ParsedName
      If clsSettings.AssistedParsing Then
        Dim ParserWin As New winAddName(False)
        ParserWin.Owner = Me
        If ParserWin.ShowDialog Then
          ParsedName = ParserWin.GetParsedName
        End If
      End If
      If ParsedName.First IsNot Nothing Then
        Crew = New winCrewEdit(ParsedName)
      Else
        Crew = New winCrewEdit
      End If
      Crew.Owner = Me
      If Crew.ShowDialog Then
        Dim NewCrew As clsCrew = Crew.Crew
        AddCrew(NewCrew, -1)
        NewCrew.IsChecked = clsSettings.CopyChecked
        Dim index As Integer = lstCrew.Items.Count - 1
        lstCrew.ScrollIntoView(lstCrew.Items(index))
        lstCrew.SelectedIndex = index
      End If
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' m_DontReorderCast stops HandleCheckedCast from moving entries or writing the backup while
  ''' every entry is checked, so the list keeps its order; the flag is cleared again afterwards.
  ''' </summary>
  Private Sub cmnuCheckAllCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuCheckAllCast.Click
    Try
      m_DontReorderCast = True
      For Each CastMember As clsCast In m_CastCollection
        CastMember.IsChecked = True
      Next
      m_DontReorderCast = False
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Crew version of check-all; m_DontReorderCrew keeps the order unchanged during the loop.
  ''' </summary>
  Private Sub cmnuCheckAllCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuCheckAllCrew.Click
    Try
      m_DontReorderCrew = True
      For Each CrewMember As clsCrew In m_CrewCollection
        CrewMember.IsChecked = True
      Next
      m_DontReorderCrew = False
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub cmnuClearGroupRoles_Click(sender As Object, e As RoutedEventArgs) Handles cmnuClearGroupRoles.Click
    Try
      ' Starts at the row after the selected group divider and clears roles up to the next
      ' divider or the end of the list.
      For i As Integer = lstCast.SelectedIndex + 1 To lstCast.Items.Count - 1
        Dim CastMember As clsCast = DirectCast(lstCast.Items(i), clsCast)
        ' Any non-person entry, including another divider, ends the group. This item is offered
        ' only when a group divider is selected (see lstCast_ContextMenuOpening).
        If CastMember.Type <> clsCommon.eItemType.Person Then
          Exit For
        Else
          CastMember.Role = String.Empty
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' After confirmation, clears Role on every cast entry, dividers included.
  ''' </summary>
  Private Sub cmnuClearRoles_Click(sender As Object, e As RoutedEventArgs) Handles cmnuClearRoles.Click
    Try
      If MessageBox.Show("Are you sure you want to clear all roles?", "CastCrewCheck", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
        For Each CastMember As clsCast In m_CastCollection
          CastMember.Role = String.Empty
        Next
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Reuses the main-menu copy. The context item is passed as sender, and the handler does not read
  ''' e.
  ''' </summary>
  Private Sub cmnuCopyCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuCopyCast.Click
    mnuCopyCast_Click(cmnuCopyCast, Nothing)
  End Sub

  Private Sub cmnuCopyCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuCopyCrew.Click
    mnuCopyCrew_Click(cmnuCopyCrew, Nothing)
  End Sub

  ''' <summary>
  ''' The puppeteer flag is read from the entry at the selected index before removal, because that
  ''' entry is gone afterwards.
  ''' </summary>
  Private Sub cmnuDeleteCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuDeleteCast.Click

    Try
      If lstCast.SelectedIndex >= 0 Then
        If m_CastCollection(lstCast.SelectedIndex).Puppeteer Then NumPuppeteers -= 1
        m_CastCollection.RemoveAt(lstCast.SelectedIndex)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Crew entries carry no puppeteer count, so removal is all that is needed.
  ''' </summary>
  Private Sub cmnuDeleteCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuDeleteCrew.Click
    Try
      If lstCrew.SelectedIndex >= 0 Then
        m_CrewCollection.RemoveAt(lstCrew.SelectedIndex)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Dividers are not duplicated. A person's copy is forced checked, appended through AddCast
  ''' (which also counts a copied puppeteer), and then placed by HandleCheckedCast.
  ''' </summary>
  Private Sub cmnuDuplicateCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuDuplicateCast.Click

    Try
      If lstCast.SelectedIndex >= 0 Then
        Dim Cast As clsCast = DirectCast(lstCast.SelectedItem, clsCast).Copy
        If Cast.IsDivider = False Then
          Cast.IsChecked = True
          AddCast(Cast, True)
          HandleCheckedCast(Cast)
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Crew version: dividers are skipped, and the checked copy is appended and then placed by
  ''' HandleCheckedCrew.
  ''' </summary>
  Private Sub cmnuDuplicateCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuDuplicateCrew.Click

    Try
      If lstCrew.SelectedIndex >= 0 Then
        Dim Crew As clsCrew = DirectCast(lstCrew.SelectedItem, clsCrew).Copy
        If Crew.IsDivider = False Then
          Crew.IsChecked = True
          AddCrew(Crew, -1)
          HandleCheckedCrew(Crew)
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Only a substring test is done here; malformed XML is caught inside PasteCast. The cast test
  ''' leaves out the closing bracket, so a CastInformation root that carries attributes is also
  ''' accepted.
  ''' </summary>
  Private Sub cmnuPasteCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuPasteCast.Click
    Dim Data As String = Clipboard.GetText()

    If Data.Contains("<CastInformation") Then
      PasteCast(Data)
    Else
      MessageBox.Show("Clipboard does not contain valid cast information")
    End If
  End Sub

  ''' <summary>
  ''' The crew test needs the exact opening tag with its closing bracket.
  ''' </summary>
  Private Sub cmnuPasteCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuPasteCrew.Click
    Dim Data As String = Clipboard.GetText()

    If Data.Contains("<CrewInformation>") Then
      PasteCrew(Data)
    Else
      MessageBox.Show("Clipboard does not contain valid crew information")
    End If
  End Sub

  ''' <summary>
  ''' Checked entries keep their current order at the top; only unchecked entries are sorted, and
  ''' they follow after the checked ones. Nothing is changed until both dialog checks have passed,
  ''' so refusing or cancelling leaves the list as it was.
  ''' </summary>
  Private Sub cmnuSortCastByActor_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSortCastByActor.Click
    Try
      Dim sl As New SortedList(Of String, clsCast)
      Dim cl As New List(Of clsCast)
      Dim GroupDivsFound As Boolean = False
      Dim EpisodeDivsFound As Boolean = False
      For i As Integer = 0 To m_CastCollection.Count - 1
        Dim Cast As clsCast = m_CastCollection(i)
        If Cast.IsChecked Then
          cl.Add(Cast)
        Else
          ' The original index is appended so that repeated names still give distinct SortedList
          ' keys. Example: two unchecked entries with last name Smith and first name John at rows
          ' 4 and 9 give keys SmithJohn4 and SmithJohn9.
          Dim SortField As String = Cast.LastName & Cast.FirstName & i.ToString
          If Cast.IsDivider AndAlso Cast.Type <> clsCommon.eItemType.EpisodeDivider Then
            GroupDivsFound = True
            ' Group and end dividers are keyed as ZZZZZZ plus their index, so they collect at the
            ' end in their original relative order.
            SortField = "ZZZZZZ" & i.ToString
          End If
          If Cast.IsDivider AndAlso Cast.Type = clsCommon.eItemType.EpisodeDivider Then
            EpisodeDivsFound = True
          End If
          sl.Add(SortField, Cast)
        End If
      Next

      ' Any unchecked episode divider stops the sort entirely with a message.
      If EpisodeDivsFound Then
        MessageBox.Show("Cast contains episode dividers!" & vbCrLf & "Sorting episodic crew is not supported!", "CastCrewCheck")
        Exit Sub
      End If

      If GroupDivsFound Then
        If MessageBox.Show("Cast contains group dividers." & vbCrLf & "Sorting will move them to the bottom of the list." & vbCrLf & "Sort anyway?", "CastCrewCheck", MessageBoxButton.YesNo) = MessageBoxResult.No Then
          Exit Sub
        End If
      End If
      ' The collection is rebuilt: first the checked entries in their old order, then the
      ' unchecked ones in key order.
      m_CastCollection.Clear()
      For i As Integer = 0 To cl.Count - 1
        m_CastCollection.Add(cl(i))
      Next
      For i As Integer = 0 To sl.Count - 1
        m_CastCollection.Add(sl.Values(i))
      Next
      sl.Clear()
      cl.Clear()
      sl = Nothing
      cl = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Same scheme as the sort by actor, keyed on Role plus the original index. An empty role gives
  ''' just the index, so entries without roles sort among themselves by row number as text.
  ''' </summary>
  Private Sub cmnuSortCastByRole_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSortCastByRole.Click
    Try
      Dim sl As New SortedList(Of String, clsCast)
      Dim cl As New List(Of clsCast)
      Dim GroupDivsFound As Boolean = False
      Dim EpisodeDivsFound As Boolean = False
      For i As Integer = 0 To m_CastCollection.Count - 1
        Dim Cast As clsCast = m_CastCollection(i)
        If Cast.IsChecked Then
          cl.Add(Cast)
        Else
          Dim SortField As String = Cast.Role & i.ToString
          If Cast.IsDivider AndAlso Cast.Type <> clsCommon.eItemType.EpisodeDivider Then
            SortField = "ZZZZZZ" & i.ToString
            GroupDivsFound = True
          End If
          If Cast.IsDivider AndAlso Cast.Type = clsCommon.eItemType.EpisodeDivider Then
            EpisodeDivsFound = True
          End If
          sl.Add(SortField, Cast)
        End If
      Next

      If EpisodeDivsFound Then
        MessageBox.Show("Cast contains episode dividers!" & vbCrLf & "Sorting episodic crew is not supported!", "CastCrewCheck")
        Exit Sub
      End If

      If GroupDivsFound Then
        If MessageBox.Show("Cast contains group dividers." & vbCrLf & "Sorting will move them to the bottom of the list." & vbCrLf & "Sort anyway?", "CastCrewCheck", MessageBoxButton.YesNo) = MessageBoxResult.No Then
          Exit Sub
        End If
      End If
      m_CastCollection.Clear()
      For i As Integer = 0 To cl.Count - 1
        m_CastCollection.Add(cl(i))
      Next
      For i As Integer = 0 To sl.Count - 1
        m_CastCollection.Add(sl.Values(i))
      Next
      sl.Clear()
      cl.Clear()
      sl = Nothing
      cl = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub


  ''' <summary>
  ''' Same scheme for crew, keyed on CreditSubtype, then CommonName, then the original index;
  ''' checked entries stay on top in their current order.
  ''' </summary>
  Private Sub cmnuSortCrewByFunction_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSortCrewByFunction.Click
    Try
      Dim sl As New SortedList(Of String, clsCrew)
      Dim cl As New List(Of clsCrew)
      Dim GroupDivsFound As Boolean = False
      Dim EpisodeDivsFound As Boolean = False
      For i As Integer = 0 To m_CrewCollection.Count - 1
        Dim Crew As clsCrew = m_CrewCollection(i)
        If Crew.IsChecked Then
          cl.Add(Crew)
        Else
          Dim SortField As String = Crew.CreditSubtype & Crew.CommonName & i.ToString
          If Crew.IsDivider AndAlso Crew.Type <> clsCommon.eItemType.EpisodeDivider Then
            GroupDivsFound = True
            SortField = "ZZZZZZ" & i.ToString
          End If
          If Crew.IsDivider AndAlso Crew.Type = clsCommon.eItemType.EpisodeDivider Then
            EpisodeDivsFound = True
          End If
          sl.Add(SortField, Crew)
        End If
      Next

      If EpisodeDivsFound Then
        MessageBox.Show("Crew contains episode dividers!" & vbCrLf & "Sorting episodic crew is not supported!", "CastCrewCheck")
        Exit Sub
      End If

      If GroupDivsFound Then
        If MessageBox.Show("Crew contains group dividers." & vbCrLf & "Sorting will move them to the bottom of the list." & vbCrLf & "Sort anyway?", "CastCrewCheck", MessageBoxButton.YesNo) = MessageBoxResult.No Then
          Exit Sub
        End If
      End If
      m_CrewCollection.Clear()
      For i As Integer = 0 To cl.Count - 1
        m_CrewCollection.Add(cl(i))
      Next
      For i As Integer = 0 To sl.Count - 1
        m_CrewCollection.Add(sl.Values(i))
      Next
      sl.Clear()
      cl.Clear()
      sl = Nothing
      cl = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Crew sort by last name and then first name, with the index appended for unique keys and
  ''' dividers pushed to the end as in the other sorts.
  ''' </summary>
  Private Sub cmnuSortCrewByName_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSortCrewByName.Click
    Try
      Dim sl As New SortedList(Of String, clsCrew)
      Dim cl As New List(Of clsCrew)
      Dim GroupDivsFound As Boolean = False
      Dim EpisodeDivsFound As Boolean = False
      For i As Integer = 0 To m_CrewCollection.Count - 1
        Dim Crew As clsCrew = m_CrewCollection(i)
        If Crew.IsChecked Then
          cl.Add(Crew)
        Else
          Dim SortField As String = Crew.LastName & Crew.FirstName & i.ToString
          If Crew.IsDivider AndAlso Crew.Type <> clsCommon.eItemType.EpisodeDivider Then
            GroupDivsFound = True
            SortField = "ZZZZZZ" & i.ToString
          End If
          If Crew.IsDivider AndAlso Crew.Type = clsCommon.eItemType.EpisodeDivider Then
            EpisodeDivsFound = True
          End If
          sl.Add(SortField, Crew)
        End If
      Next

      If EpisodeDivsFound Then
        MessageBox.Show("Crew contains episode dividers!" & vbCrLf & "Sorting episodic crew is not supported!", "CastCrewCheck")
        Exit Sub
      End If

      If GroupDivsFound Then
        If MessageBox.Show("Crew contains group dividers." & vbCrLf & "Sorting will move them to the bottom of the list." & vbCrLf & "Sort anyway?", "CastCrewCheck", MessageBoxButton.YesNo) = MessageBoxResult.No Then
          Exit Sub
        End If
      End If
      m_CrewCollection.Clear()
      For i As Integer = 0 To cl.Count - 1
        m_CrewCollection.Add(cl(i))
      Next
      For i As Integer = 0 To sl.Count - 1
        m_CrewCollection.Add(sl.Values(i))
      Next
      sl.Clear()
      cl.Clear()
      sl = Nothing
      cl = Nothing
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Moves the column at position 1 to the end and leaves the first column fixed. Example: columns
  ''' A, B, C become A, C, B, and a second use gives A, B, C again.
  ''' </summary>
  Private Sub cmnuSwapColumns_Click(sender As Object, e As RoutedEventArgs) Handles cmnuSwapColumns.Click
    Dim col As GridViewColumn = grvCast.Columns(1)
    grvCast.Columns.RemoveAt(1)
    grvCast.Columns.Add(col)
  End Sub

  ''' <summary>
  ''' Bulk uncheck; the flag keeps HandleCheckedCast from moving each entry as it is unchecked.
  ''' </summary>
  Private Sub cmnuUncheckAllCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuUncheckAllCast.Click
    Try
      m_DontReorderCast = True
      For Each CastMember As clsCast In m_CastCollection
        CastMember.IsChecked = False
      Next
      m_DontReorderCast = False
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Crew bulk uncheck, guarded by m_DontReorderCrew in the same way.
  ''' </summary>
  Private Sub cmnuUncheckAllCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuUncheckAllCrew.Click
    Try
      m_DontReorderCrew = True
      For Each CrewMember As clsCrew In m_CrewCollection
        CrewMember.IsChecked = False
      Next
      m_DontReorderCrew = False
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Hands both live collections to the backup object and writes both parts under the current
  ''' title. Callers run it after a full load or paste so the backup matches the lists.
  ''' </summary>
  Private Sub DoBackup()

    Try
      With m_Backup
        .CastBackup = m_CastCollection
        .CrewBackup = m_CrewCollection

        .BackupCast(txtTitle.Text)
        .BackupCrew(txtTitle.Text)

      End With
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Returns Count when every entry is checked, and 0 for an empty list; Insert accepts either
  ''' value. Example: checked flags T, T, F, T give 2.
  ''' </summary>
  Private Function FindFirstUncheckedCast() As Integer
    Try
      FindFirstUncheckedCast = m_CastCollection.Count
      For index As Integer = 0 To m_CastCollection.Count - 1
        If m_CastCollection(index).IsChecked = False Then
          FindFirstUncheckedCast = index
          Exit For
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Function

  ''' <summary>
  ''' Crew counterpart; returns Count when all rows are checked.
  ''' </summary>
  Private Function FindFirstUncheckedCrew() As Integer
    Try
      FindFirstUncheckedCrew = m_CrewCollection.Count
      For index As Integer = 0 To m_CrewCollection.Count - 1
        If m_CrewCollection(index).IsChecked = False Then
          FindFirstUncheckedCrew = index
          Exit For
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Function

  ''' <summary>
  ''' Scans from the bottom for the last checked crew row and skips CurrentIndex, so the row being
  ''' moved is never its own target; returns -1 when no other row is checked. Example: flags T, F,
  ''' T, F with CurrentIndex 2 give 0.
  ''' </summary>
  Private Function FindLastCheckedCrew(ByVal CurrentIndex As Integer) As Integer
    Try
      FindLastCheckedCrew = -1
      For index As Integer = m_CrewCollection.Count - 1 To 0 Step -1
        If index <> CurrentIndex AndAlso m_CrewCollection(index).IsChecked Then
          FindLastCheckedCrew = index
          Exit For
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Function

  ''' <summary>
  ''' With MoveChecked on, the entry is removed and then reinserted at the first unchecked index, so
  ''' checking lifts it to the bottom of the checked block and unchecking drops it to the top of the
  ''' unchecked block. Removing first keeps its own state out of the search. Example: flags T, T, F,
  ''' F, F with row 3 just checked become T, T, F, F after removal, so the entry lands at 2. The
  ''' cast backup is rewritten even when MoveChecked is off.
  ''' </summary>
  Private Sub HandleCheckedCast(ByVal Cast As clsCast)

    Try
      ' Both the move and the backup are skipped during bulk check changes and whenever
      ' ShouldNotBeMoved finds the following row checked.
      If m_DontReorderCast = False AndAlso ShouldNotBeMoved(Cast) = False Then
        If clsSettings.MoveChecked Then
          m_CastCollection.Remove(Cast)
          Dim Index As Integer = FindFirstUncheckedCast()
          m_CastCollection.Insert(Index, Cast)
          lstCast.SelectedIndex = Index
        End If
        With m_Backup
          .CastBackup = m_CastCollection

          .BackupCast(txtTitle.Text)
        End With
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Crew counterpart with the same placement and backup rules, writing only the crew part of the
  ''' backup.
  ''' </summary>
  Private Sub HandleCheckedCrew(ByVal Crew As clsCrew)

    Try
      If m_DontReorderCrew = False AndAlso ShouldNotBeMoved(Crew) = False Then
        If clsSettings.MoveChecked Then
          m_CrewCollection.Remove(Crew)
          Dim Index As Integer = FindFirstUncheckedCrew()
          m_CrewCollection.Insert(Index, Crew)
          lstCrew.SelectedIndex = Index
        End If
        With m_Backup
          .CrewBackup = m_CrewCollection

          .BackupCrew(txtTitle.Text)

        End With
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Expects a CastInformation root with a Title child; a missing node throws and is reported. When
  ''' a different, non-empty title is already shown and Shift is not held, the crew list is cleared
  ''' so both lists refer to one title. Holding Shift keeps the existing crew.
  ''' </summary>
  Private Sub InsertAllCast(ByVal xmlDoc As XmlDocument)
    Try
      Dim DvdNode As XmlNode = xmlDoc.SelectSingleNode("CastInformation")
      Dim Title As String = DvdNode.SelectSingleNode("Title").InnerText
      If txtTitle.Text <> String.Empty AndAlso txtTitle.Text <> Title AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then
        m_CrewCollection.Clear()
      End If
      txtTitle.Text = Title

      ProcessCast(DvdNode)

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Mirror of InsertAllCast. Clearing the cast here also resets the puppeteer count, because the
  ''' collection is cleared directly rather than entry by entry.
  ''' </summary>
  Private Sub InsertAllCrew(ByVal xmlDoc As XmlDocument)
    Try
      Dim DvdNode As XmlNode = xmlDoc.SelectSingleNode("CrewInformation")
      Dim Title As String = DvdNode.SelectSingleNode("Title").InnerText
      If txtTitle.Text <> String.Empty AndAlso txtTitle.Text <> Title AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then
        m_CastCollection.Clear()
        NumPuppeteers = 0
      End If
      txtTitle.Text = Title

      ProcessCrew(DvdNode)

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Accepts either a Collection root wrapping DVD elements or a bare DVD root; with a collection,
  ''' SelectSingleNode reads only the first DVD. The count is reset before ProcessCast rebuilds it
  ''' through AddCast, and both parts are backed up at the end.
  ''' </summary>
  Private Sub LoadFile(ByVal Name As String)

    Try
      NumPuppeteers = 0
      Dim xmlDoc As New XmlDocument
      xmlDoc.Load(Name)

      Dim DvdNode As XmlNode
      Dim Collection As XmlNode = xmlDoc.SelectSingleNode("Collection")
      If IsNothing(Collection) Then
        DvdNode = xmlDoc.SelectSingleNode("DVD")
      Else
        DvdNode = Collection.SelectSingleNode("DVD")
      End If
      txtTitle.Text = DvdNode.SelectSingleNode("Title").InnerText

      ProcessCast(DvdNode)
      ProcessCrew(DvdNode)

      DoBackup()

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' A selected group divider shows the clear-group item and disables clear-all; any other selected
  ''' row does the reverse. With no selection the menu keeps whatever state it had last.
  ''' </summary>
  Private Sub lstCast_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles lstCast.ContextMenuOpening
    If lstCast.SelectedIndex > -1 Then
      Dim Cast As clsCast = DirectCast(lstCast.SelectedItem, clsCast)

      If Cast.Type = clsCommon.eItemType.GroupDivider Then
        cmnuClearGroupRoles.Visibility = Windows.Visibility.Visible
        cmnuClearRoles.IsEnabled = False
      Else
        cmnuClearGroupRoles.Visibility = Windows.Visibility.Collapsed
        cmnuClearRoles.IsEnabled = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' A divider is edited by building a new divider and putting it at the same index. Its handler is
  ''' connected by hand because AddCast is not used, since that would append the entry and count
  ''' puppeteers. For a person, the puppeteer flag is read from Cast before and after the dialog,
  ''' and any change adjusts the count. With CopyChecked on, the window's result replaces the row,
  ''' marked changed and checked.
  ''' </summary>
  Private Sub lstCast_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstCast.MouseDoubleClick

    Try
      Me.Topmost = False
      Dim Cast As clsCast = DirectCast(lstCast.SelectedItem, clsCast)
      If Cast Is Nothing Then Return
      If Cast.IsDivider Then
        Dim NewDivider As New winDivider(True)
        NewDivider.Caption = Cast.FirstName
        NewDivider.DividerType = Cast.Type
        NewDivider.Owner = Me
        If NewDivider.ShowDialog Then
          Dim NewCast As New clsCast(NewDivider.Caption, NewDivider.DividerType)
          NewCast.IsDivider = True
          NewCast.IsChecked = True
          AddHandler NewCast.CheckedChanged, AddressOf HandleCheckedCast
          Dim index As Integer = lstCast.SelectedIndex
          m_CastCollection.RemoveAt(index)
          m_CastCollection.Insert(index, NewCast)
        End If
      Else
        Dim Cast_Win As New winCastEdit(Cast)
        Cast_Win.Owner = Me
        Dim WasPuppeteer As Boolean = Cast.Puppeteer
        If Cast_Win.ShowDialog Then
          Dim IsPuppeteer As Boolean = Cast.Puppeteer
          If WasPuppeteer AndAlso Not IsPuppeteer Then NumPuppeteers -= 1
          If IsPuppeteer AndAlso Not WasPuppeteer Then NumPuppeteers += 1
          If clsSettings.CopyChecked Then
            Cast = Cast_Win.Cast
            Cast.IsChanged = True
            Cast.IsChecked = True
            Dim index As Integer = lstCast.SelectedIndex
            m_CastCollection.RemoveAt(index)
            m_CastCollection.Insert(index, Cast)
          End If
        End If
      End If
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Ctrl plus the configured check shortcut checks the selected row and then steps the selection
  ''' down one row, so repeated presses work down the list; on the last row the selection stays put.
  ''' </summary>
  Private Sub lstCast_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles lstCast.PreviewKeyUp
    Try
      If My.Computer.Keyboard.CtrlKeyDown AndAlso clsSettings.CheckKey(e.Key) = clsSettings.eShortCut.CheckCast AndAlso lstCast.SelectedIndex > -1 Then
        m_CastCollection(lstCast.SelectedIndex).IsChecked = True
        If lstCast.SelectedIndex < lstCast.Items.Count - 1 Then
          lstCast.SelectedIndex += 1
          lstCast.ScrollIntoView(lstCast.SelectedItem)
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the cast handler, and also carries the divider's credit category through the dialog.
  ''' For a person, the dialog result is kept as a nullable: Nothing passes the first test but fails
  ''' HasValue, so only an explicit True with CopyChecked on replaces the row with the window's
  ''' copy.
  ''' </summary>
  Private Sub lstCrew_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstCrew.MouseDoubleClick
    Try
      Me.Topmost = False
      Dim Crew As clsCrew = DirectCast(lstCrew.SelectedItem, clsCrew)
      If Crew Is Nothing Then Return
      If Crew.IsDivider Then
        Dim NewDivider As New winDivider(False)
        NewDivider.Caption = Crew.FirstName
        NewDivider.DividerType = Crew.Type
        NewDivider.CrewCategory = Crew.CreditType
        NewDivider.Owner = Me
        If NewDivider.ShowDialog Then
          Dim NewCrew As New clsCrew(NewDivider.Caption, NewDivider.DividerType)
          NewCrew.IsDivider = True
          NewCrew.IsChecked = True
          AddHandler NewCrew.CheckedChanged, AddressOf HandleCheckedCrew
          NewCrew.CreditType = NewDivider.CrewCategory
          Dim index As Integer = lstCrew.SelectedIndex
          m_CrewCollection.RemoveAt(index)
          m_CrewCollection.Insert(index, NewCrew)
        End If
      Else
        Dim Crew_Win As New winCrewEdit(Crew)
        Crew_Win.Owner = Me
        Dim Changed As Boolean? = Crew_Win.ShowDialog
        If Changed Is Nothing OrElse Changed = True Then
          If clsSettings.CopyChecked AndAlso Changed.HasValue Then
            Crew = Crew_Win.Crew
            Crew.IsChanged = True
            Crew.IsChecked = True
            Dim index As Integer = lstCrew.SelectedIndex
            m_CrewCollection.RemoveAt(index)
            m_CrewCollection.Insert(index, Crew)
          End If
        End If
      End If
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Sets the same sources as Loaded, so each activation points the lists back at the live
  ''' collections.
  ''' </summary>
  Private Sub MainWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    Try
      lstCast.ItemsSource = m_CastCollection
      lstCrew.ItemsSource = m_CrewCollection

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The backup is kept when Shift is held or clsCommon reports the session ending, and deleted
  ''' otherwise. Settings are saved and the trace window closed in every case where no exception
  ''' occurs first.
  ''' </summary>
  Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Try
      If My.Computer.Keyboard.ShiftKeyDown = False AndAlso clsCommon.SessionEnding = False Then m_Backup.DeleteBackup()
      clsSettings.SaveSettings()
      If Not m_TraceWindow Is Nothing Then
        m_TraceWindow.Close()
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    Try
      lstCast.ItemsSource = m_CastCollection
      lstCrew.ItemsSource = m_CrewCollection

      clsSettings.LoadSettings()
      ' Settings are loaded first, because CtrlTtoggle, the warnings and the restore below all
      ' read them.
      CtrlTtoggle()
      If clsSettings.CheckBYs Then
        clsCommon.ByList = clsBirthYear.GetBirthyearList
      End If

      ' Each active warning shows its label and creates a timer. If both apply, the second
      ' assignment replaces the first timer before it starts, and after one 15-second tick the
      ' whole bottom panel is collapsed.
      If clsSettings.CopyChecked = False Then
        m_WarningTimer = New DispatcherTimer
        txtCopyChecked.Visibility = Windows.Visibility.Visible
      End If
      If clsSettings.UseAsCredited Then
        m_WarningTimer = New DispatcherTimer
        txtUseCred.Visibility = Windows.Visibility.Visible
      End If
      If Not m_WarningTimer Is Nothing Then
        m_WarningTimer.Interval = New TimeSpan(0, 0, 15)
        m_WarningTimer.Start()

      End If
      ' Cast is restored before crew. InsertAllCast starts with an empty title and so clears
      ' nothing, and InsertAllCrew then finds the same title, so both halves of the saved session
      ' survive.
      If m_Backup.StartupCheck() Then
        If MessageBox.Show("A backup from the previous session is available." & vbCrLf & "Do you wish to restore the data from that session?", "CastCrewCheck", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

          With m_Backup
            .Restore()
            If .CastDocument IsNot Nothing Then
              InsertAllCast(.CastDocument)
            End If
            If .CrewDocument IsNot Nothing Then
              InsertAllCrew(.CrewDocument)
            End If
          End With
        End If
      End If

      If clsSettings.Trace Then
        m_TraceWindow = New winTrace
        m_TraceWindow.Topmost = True
        m_TraceWindow.Show()
      End If

      ' Registers both channels; incoming messages go to m_listener_MessageReceived.
      m_listener = m_client.Listeners.GetListenerForMode(XDTransportMode.HighPerformanceUI)
      m_listener.RegisterChannel("SolmezaCast")
      m_listener.RegisterChannel("SolmezaCrew")

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Flips both menu checks and then applies them through their click handlers, so opacity and
  ''' Topmost always match the menu after the call.
  ''' </summary>
  Private Sub CtrlTtoggle()
    mnuTranslucent.IsChecked = Not mnuTranslucent.IsChecked
    mnuOnTop.IsChecked = Not mnuOnTop.IsChecked
    mnuTranslucent_Click(mnuTranslucent, Nothing)
    mnuOnTop_Click(mnuOnTop, Nothing)
  End Sub

  ''' <summary>
  ''' A left-button press that reaches the window lets the user drag it by any such area.
  ''' </summary>
  Private Sub MainWindow_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
    If e.ChangedButton = Input.MouseButton.Left Then
      Me.DragMove()
    End If
  End Sub

  Private Sub MainWindow_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
    Try
      If mnuTranslucent.IsChecked Then
        Me.Opacity = clsSettings.OpacityOver
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' While the application is active the hover opacity stays after the pointer leaves; it drops
  ''' back on deactivation in m_Common_ActiveChanged.
  ''' </summary>
  Private Sub MainWindow_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
    Try
      If mnuTranslucent.IsChecked AndAlso m_IamActive = False Then
        Me.Opacity = clsSettings.Opacity
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Each shortcut is tested on its own through clsSettings.CheckKey, and only while Ctrl is held.
  ''' AddMember and AddDivider act on the selected tab: 0 for cast, 1 for crew.
  ''' </summary>
  Private Sub MainWindow_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
    Try
      If My.Computer.Keyboard.CtrlKeyDown Then
        If clsSettings.CheckKey(e.Key) = clsSettings.eShortCut.Toggle Then
          CtrlTtoggle()
        End If
        ' The hide shortcut drops opacity to 0.01 and saves the previous value. The m_IsHidden
        ' test stops key repeat from saving 0.01 over the real value.
        If clsSettings.CheckKey(e.Key) = clsSettings.eShortCut.HideWindow AndAlso Not m_IsHidden Then
          m_PrevOpacity = Me.Opacity
          Me.Opacity = 0.01
          m_IsHidden = True
        End If
        If clsSettings.CheckKey(e.Key) = clsSettings.eShortCut.AddMember Then
          If tabMain.SelectedIndex = 0 Then
            cmnuAddCast_Click(cmnuAddCast, Nothing)
          ElseIf tabMain.SelectedIndex = 1 Then
            cmnuAddCrew_Click(cmnuAddCrew, Nothing)
          End If
        End If
        If clsSettings.CheckKey(e.Key) = clsSettings.eShortCut.AddDivider Then
          If tabMain.SelectedIndex = 0 Then
            cmnuAddCastDivider_Click(cmnuAddCastDivider, Nothing)
          ElseIf tabMain.SelectedIndex = 1 Then
            cmnuAddCrewDivider_Click(cmnuAddCrewDivider, Nothing)
          End If
        End If
        If clsSettings.CheckKey(e.Key) = clsSettings.eShortCut.Paste Then
          mnuPasteAny_Click(mnuPasteAny, Nothing)
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Saved opacity and flag for the hide shortcut; restored on the next key release or on
  ''' deactivation.
  ''' </summary>
  Private m_PrevOpacity As Double
  Private m_IsHidden As Boolean

  Private Sub MainWindow_PreviewKeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyUp
    Try
      ' Any key release ends hiding, so the window stays near-invisible only while the shortcut is
      ' held down.
      If m_IsHidden Then
        Me.Opacity = m_PrevOpacity
        m_IsHidden = False
      End If
      If My.Computer.Keyboard.CtrlKeyDown Then
        If e.Key = Key.Add Then
          Me.FontSize += 1
        ElseIf e.Key = Key.Subtract Then
          ' Ctrl with numpad minus stops at 7: from 8 it goes to 7, and from 7 it does nothing.
          ' Ctrl with numpad 0 resets the size to 12.
          If Me.FontSize >= 8 Then Me.FontSize -= 1
        ElseIf e.Key = Key.NumPad0 Then
          Me.FontSize = 12
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuAbout.Click

    Try
      Me.Topmost = False
      Dim Help As New winAbout
      Help.ShowDialog()
      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Resets the lists, the count, the notes and the title; the backup is not touched.
  ''' </summary>
  Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuClear.Click

    Try
      m_CastCollection.Clear()
      m_CrewCollection.Clear()
      NumPuppeteers = 0
      txtNotes.Text = String.Empty
      txtTitle.Text = String.Empty
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuCopyCast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuCopyCast.Click

    Try
      ' The CopyChecked flag is passed to clsXml, which builds the document from the collection
      ' and title.
      Dim Data As XmlDocument = clsXml.CastToDoc(m_CastCollection, txtTitle.Text, clsSettings.CopyChecked)
      ' XML with at least one Actor node goes to the clipboard. With none: if CopyChecked is on
      ' and entries exist, the user is told nothing was checked; if CopyChecked is off and entries
      ' exist, the XML is still copied; an empty list gives a message.
      If Data.SelectNodes("CastInformation/Actors/Actor").Count > 0 Then
        Clipboard.SetDataObject(clsCommon.PurgeUnsupportedCharacters(Data.OuterXml))
      Else
        If clsSettings.CopyChecked AndAlso m_CastCollection.Count > 0 Then
          MessageBox.Show("No cast copied because no cast was checked")
        ElseIf Not clsSettings.CopyChecked AndAlso m_CastCollection.Count > 0 Then
          Clipboard.SetDataObject(clsCommon.PurgeUnsupportedCharacters(Data.OuterXml))
        Else
          MessageBox.Show("There was no cast to copy!")
        End If
      End If
    Catch ex As Exception
      ' A clipboard-open failure is recognised by its message text and reported in plain terms;
      ' any other error goes to clsError.
      If ex.Message.Contains("CLIPBRD_E_CANT_OPEN") Then
        MessageBox.Show("Cannot copy to clipboard. Some other applications seems to have the clipboard open.", "CastCrewCheck", MessageBoxButton.OK, MessageBoxImage.Error)
      Else
        clsError.ShowError(ex)
      End If
    End Try
  End Sub


  Private Sub mnuCopyCrew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuCopyCrew.Click

    Try
      ' Same rules as the cast copy, testing for Credit nodes instead of Actor nodes.
      Dim Data As XmlDocument = clsXml.CrewToDoc(m_CrewCollection, txtTitle.Text, clsSettings.CopyChecked)

      If Data.SelectNodes("CrewInformation/Credits/Credit").Count > 0 Then
        Clipboard.SetDataObject(clsCommon.PurgeUnsupportedCharacters(Data.OuterXml))
      Else
        If clsSettings.CopyChecked AndAlso m_CrewCollection.Count > 0 Then
          MessageBox.Show("No crew copied because no crew was checked")
        ElseIf Not clsSettings.CopyChecked AndAlso m_CrewCollection.Count > 0 Then
          Clipboard.SetDataObject(clsCommon.PurgeUnsupportedCharacters(Data.OuterXml))
        Else
          MessageBox.Show("There was no crew to copy!")
        End If
      End If
    Catch ex As Exception
      If ex.Message.Contains("CLIPBRD_E_CANT_OPEN") Then
        MessageBox.Show("Cannot copy to clipboard. Some other applications seems to have the clipboard open.", "CastCrewCheck", MessageBoxButton.OK, MessageBoxImage.Error)
      Else
        clsError.ShowError(ex)
      End If
    End Try
  End Sub

  Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuExit.Click
    Me.Close()
  End Sub

  Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuHelp.Click
    Try
      ' The help file is expected beside the executable; Process.Start opens it with the handler
      ' the shell has for that file type.
      Process.Start(My.Application.Info.DirectoryPath & "\CastCrewCheck.chm")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuLoadSession_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuLoadSession.Click
    Try
      Dim OpenDialog As New Microsoft.Win32.OpenFileDialog

      With OpenDialog
        .DefaultExt = ".sess"
        .Filter = "CastCrewCheck session files|*.sess"
        .FilterIndex = 0
        .Title = "Load Session"
      End With
      ' Don't use TryCast here! With version 4.8.1 of .Net it results in an oddity I can't explain!
      If OpenDialog.ShowDialog <> True Then
        Return
      End If

      ' A session file is three parts split by a line of ten dashes: cast XML, crew XML and the
      ' notes, as mnuSaveSession_Click writes them. A file with fewer parts throws on indexing and
      ' is reported by the Catch.
      Dim Data As String = My.Computer.FileSystem.ReadAllText(OpenDialog.FileName)

      Dim sepStrings() As String = {"----------"}
      Dim Text() As String = Data.Split(sepStrings, StringSplitOptions.None)

      ' The two XML parts overwrite the backup files and are then read back through Restore, which
      ' reuses the startup restore path. Trim removes the line breaks that AppendLine added around
      ' the separators; the notes are only TrimStart-ed, so their trailing lines are kept.
      My.Computer.FileSystem.WriteAllText(m_CastBackupName, Text(0).Trim, False)
      My.Computer.FileSystem.WriteAllText(m_CrewBackupName, Text(1).Trim, False)
      txtNotes.Text = Text(2).TrimStart

      ' Both lists and the count are cleared before restoring, so nothing from the previous
      ' session is kept even when the titles match.
      m_CastCollection.Clear()
      m_CrewCollection.Clear()
      NumPuppeteers = 0

      With m_Backup
        .Restore()
        If .CastDocument IsNot Nothing Then
          InsertAllCast(.CastDocument)
        End If
        If .CrewDocument IsNot Nothing Then
          InsertAllCrew(.CrewDocument)
        End If
      End With

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuOnTop_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuOnTop.Click

    Try
      If mnuOnTop.IsChecked Then
        Me.Topmost = True
      Else
        Me.Topmost = False
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' The settings window reports live changes through OpacityChanged, so the window previews them.
  ''' Afterwards the normal Opacity is applied whether or not the dialog was accepted, which undoes
  ''' a preview that was cancelled.
  ''' </summary>
  Private Sub mnuOpacity_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuOpacity.Click

    Try
      Dim Opacity As New winSettings
      Opacity.Owner = Me
      Opacity.OpacitySetting = clsSettings.Opacity
      Opacity.OpacityOverSetting = clsSettings.OpacityOver
      AddHandler Opacity.OpacityChanged, AddressOf OpacityChanged
      Me.Topmost = False
      If Opacity.ShowDialog() Then
        clsSettings.Opacity = Opacity.OpacitySetting
        clsSettings.OpacityOver = Opacity.OpacityOverSetting
      End If
      Me.Opacity = clsSettings.Opacity

      If mnuOnTop.IsChecked Then Me.Topmost = True
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuOpen.Click
    Try
      ' A chosen XML export is handed to LoadFile; cancelling does nothing.
      Dim OpenDialog As New OpenFileDialog

      With OpenDialog
        .Filter = "Profiler exports (*.xml)|*.xml"
        .FilterIndex = 0
        .Title = "Select exported collection"

      End With

      ' Don't use TryCast here! With version 4.8.1 of .Net it results in an oddity I can't explain!
      If OpenDialog.ShowDialog Then LoadFile(OpenDialog.FileName)

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub

  ''' <summary>
  ''' The cast test runs first and does not need the closing bracket; crew needs the exact opening
  ''' tag. Trace writes only when a trace window exists.
  ''' </summary>
  Private Sub mnuPasteAny_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuPasteAny.Click

    Dim Data As String = Clipboard.GetText()

    If Data.Contains("<CastInformation") Then
      PasteCast(Data)
      Trace("PasteCast")
    ElseIf Data.Contains("<CrewInformation>") Then
      PasteCrew(Data)
      Trace("PasteCrew")
    Else
      MessageBox.Show("Clipboard does not contain valid cast or crew information")
    End If
  End Sub

  Private Sub Trace(Data As String)
    ' The null-conditional call makes tracing do nothing when trace mode was off at load and no
    ' window was created.
    m_TraceWindow?.Trace(Data)
  End Sub

  Private Sub mnuSaveSession_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuSaveSession.Click
    Try
      Dim SaveDialog As New SaveFileDialog

      With SaveDialog
        .DefaultExt = ".sess"
        .Filter = "CastCrewCheck session files|*.sess"
        .FilterIndex = 0
        .Title = "Save Session"
      End With

      ' Don't use TryCast here! With version 4.8.1 of .Net it results in an oddity I can't explain!
      If SaveDialog.ShowDialog Then
        ' The session is built from the backup files as they stand, so it holds the lists as of
        ' the last backup write. Button reorders and sorts, for example, do not write a backup. A
        ' missing backup file makes ReadAllText throw, and the Catch reports it.
        Dim Data As New StringBuilder()
        Data.AppendLine(My.Computer.FileSystem.ReadAllText(m_CastBackupName))
        Data.AppendLine("----------")
        Data.AppendLine(My.Computer.FileSystem.ReadAllText(m_CrewBackupName))
        Data.AppendLine("----------")
        Data.AppendLine(txtNotes.Text)
        My.Computer.FileSystem.WriteAllText(SaveDialog.FileName, Data.ToString, False)
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub
  Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuSettings.Click
    Try
      Dim s As New winSettings2
      s.Owner = Me
      ' After accepted settings, the birth-year list is loaded if it has not been loaded yet; once
      ' loaded it is kept.
      If s.ShowDialog Then
        If clsCommon.ByList Is Nothing Then
          clsCommon.ByList = clsBirthYear.GetBirthyearList
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuShortCuts_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuShortCuts.Click
    Dim w As New winShortCut
    w.ShowDialog()
  End Sub

  Private Sub mnuTranslucent_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuTranslucent.Click

    Try
      ' Turning translucency on starts at the hover opacity, and the normal Opacity applies once
      ' the pointer leaves or the application deactivates. Turning it off sets full opacity and
      ' disables the opacity settings item.
      If mnuTranslucent.IsChecked Then
        Me.Opacity = clsSettings.OpacityOver
        mnuOpacity.IsEnabled = True
      Else
        Me.Opacity = 1
        mnuOpacity.IsEnabled = False
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Activation state as reported by clsCommon; MainWindow_MouseLeave reads it to keep the hover
  ''' opacity while active. Starts True.
  ''' </summary>
  Private m_IamActive As Boolean = True
  ''' <summary>
  ''' Set during bulk check and uncheck so that HandleCheckedCast and HandleCheckedCrew skip both
  ''' reordering and the backup.
  ''' </summary>
  Private m_DontReorderCast As Boolean = False
  Private m_DontReorderCrew As Boolean = False

  ''' <summary>
  ''' On deactivation, a translucent window drops to the normal opacity and a pending hide is
  ''' cancelled. The hide restore runs second, so when both apply the saved pre-hide opacity is the
  ''' one left in place.
  ''' </summary>
  Private Sub m_Common_ActiveChanged(ByVal active As Boolean) Handles m_Common.ActiveChanged

    Try
      m_IamActive = active
      If active = False Then
        If mnuTranslucent.IsChecked Then
          Me.Opacity = clsSettings.Opacity
        End If
        If m_IsHidden Then
          Me.Opacity = m_PrevOpacity
          m_IsHidden = False
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub m_WarningTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_WarningTimer.Tick
    Try
      ' One-shot: the timer stops itself and collapses the bottom panel that holds the warning
      ' labels.
      m_WarningTimer.Stop()
      spnlBottom.Visibility = Windows.Visibility.Collapsed
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub OpacityChanged(Value As Double)
    ' Live preview from the opacity settings window; mnuOpacity_Click sets the final value after
    ' the dialog closes.
    Me.Opacity = Value
  End Sub

  Private Sub PasteCast(ByVal Data As String)

    Try
      ' The count is reset because ProcessCast clears the cast and rebuilds it through AddCast,
      ' which counts puppeteers again. The crew is kept unless InsertAllCast clears it for a
      ' different title.
      NumPuppeteers = 0
      Dim xmlDoc As New XmlDocument

      xmlDoc.LoadXml(Data)

      InsertAllCast(xmlDoc)

      DoBackup()

      tabMain.SelectedIndex = 0
      txtNotes.Text = String.Empty
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub PasteCrew(ByVal Data As String)

    Try
      ' No count reset is needed here; InsertAllCrew resets it whenever it clears the cast.
      Dim xmlDoc As New XmlDocument

      xmlDoc.LoadXml(Data)

      InsertAllCrew(xmlDoc)

      DoBackup()
      txtNotes.Text = String.Empty

      tabMain.SelectedIndex = 1
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub


  ''' <summary>
  ''' Rebuilds the cast from the children of Actors. Actor elements become people; any other element
  ''' becomes a divider whose Type attribute picks Group, Episode or otherwise an end divider, and
  ''' an end divider drops its caption. All person attributes except Puppeteer and IsChecked are
  ''' required. A missing one throws, ending the loop with the entries added so far kept.
  ''' </summary>
  Private Sub ProcessCast(ByVal DvdNode As XmlNode)

    Try
      m_CastCollection.Clear()

      Dim ActorList As XmlNodeList = DvdNode.SelectSingleNode("Actors").ChildNodes
      For Each Person As XmlNode In ActorList
        Dim Cast As clsCast
        If Person.LocalName = "Actor" Then
          With Person
            Dim FirstName As String = .Attributes("FirstName").Value
            Dim MiddleName As String = .Attributes("MiddleName").Value
            Dim lastName As String = .Attributes("LastName").Value
            Dim CreditedAs As String = .Attributes("CreditedAs").Value
            Dim BirthYear As Integer = CInt(.Attributes("BirthYear").Value)
            Dim Role As String = .Attributes("Role").Value
            Dim Voice As Boolean = CBool(.Attributes("Voice").Value)
            Dim Uncredited As Boolean = CBool(.Attributes("Uncredited").Value)
            Dim Puppet As Boolean = False
            If Not .Attributes("Puppeteer") Is Nothing Then
              Puppet = CBool(.Attributes("Puppeteer").Value)
            End If

            Cast = New clsCast(FirstName, MiddleName, lastName, CreditedAs, _
                Role, BirthYear, Voice, Uncredited, Puppet)
            If Not .Attributes("IsChecked") Is Nothing Then
              Cast.IsChecked = CBool(.Attributes("IsChecked").Value)
            End If
          End With
        Else
          Dim Caption As String = Person.Attributes("Caption").Value
          Dim DataType As String = Person.Attributes("Type").Value
          Select Case DataType
            Case "Group"
              Cast = New clsCast(Caption, clsCommon.eItemType.GroupDivider)
            Case "Episode"
              Cast = New clsCast(Caption, clsCommon.eItemType.EpisodeDivider)
            Case Else
              Cast = New clsCast(String.Empty, clsCommon.eItemType.EndDivider)
          End Select
          If Not Person.Attributes("IsChecked") Is Nothing Then
            Cast.IsChecked = CBool(Person.Attributes("IsChecked").Value)
          End If
          Cast.IsDivider = True
        End If
        AddCast(Cast, False)
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern for the children of Credits. CustomRole and IsChecked are optional. Group and end
  ''' dividers also require a CreditType attribute, while episode dividers do not read one.
  ''' </summary>
  Private Sub ProcessCrew(ByVal DvdNode As XmlNode)

    Try
      m_CrewCollection.Clear()

      Dim CreditList As XmlNodeList = DvdNode.SelectSingleNode("Credits").ChildNodes
      For Each Person As XmlNode In CreditList
        Dim Crew As clsCrew
        If Person.LocalName = "Credit" Then
          With Person
            Dim FirstName As String = .Attributes("FirstName").Value
            Dim MiddleName As String = .Attributes("MiddleName").Value
            Dim lastName As String = .Attributes("LastName").Value
            Dim CreditedAs As String = .Attributes("CreditedAs").Value
            Dim BirthYear As Integer = CInt(.Attributes("BirthYear").Value)
            Dim CreditType As String = .Attributes("CreditType").Value
            Dim CreditSubtype As String = .Attributes("CreditSubtype").Value
            Dim CustomRole As String = String.Empty
            If Not .Attributes("CustomRole") Is Nothing Then
              CustomRole = .Attributes("CustomRole").Value
            End If

            Crew = New clsCrew(FirstName, MiddleName, lastName, CreditedAs, _
                 BirthYear, CreditType, CreditSubtype, CustomRole)
            If Not .Attributes("IsChecked") Is Nothing Then
              Crew.IsChecked = CBool(.Attributes("IsChecked").Value)
            End If
            AddCrew(Crew, -1)
          End With
        Else
          Dim Caption As String = Person.Attributes("Caption").Value
          Dim DataType As String = Person.Attributes("Type").Value
          Select Case DataType
            Case "Group"
              Crew = New clsCrew(Caption, clsCommon.eItemType.GroupDivider)
              Crew.CreditType = Person.Attributes("CreditType").Value
            Case "Episode"
              Crew = New clsCrew(Caption, clsCommon.eItemType.EpisodeDivider)
            Case Else
              Crew = New clsCrew(String.Empty, clsCommon.eItemType.EndDivider)
              Crew.CreditType = Person.Attributes("CreditType").Value
          End Select
          Crew.IsDivider = True
          If Not Person.Attributes("IsChecked") Is Nothing Then
            Crew.IsChecked = CBool(Person.Attributes("IsChecked").Value)
          End If
          AddCrew(Crew, -1)
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True if this item is either the last, or if it is followed by a checked item
  ''' </summary>
  ''' <remarks>This allows us to prevent the item from being moved to the bottom of the 
  ''' list. As a side effect group dividers will still be movable in groups</remarks>
  Private Function ShouldNotBeMoved(ByVal obj As Object) As Boolean

    Try
      ' An object whose TypeName is not clsCast is converted to clsCrew.
      ShouldNotBeMoved = False
      'First we need to find out if the checked item is a cast or a crew member

      If TypeName(obj) = "clsCast" Then
        Dim Cast As clsCast = CType(obj, clsCast)
        Dim i As Integer = m_CastCollection.IndexOf(Cast)
        ' The result is the checked state of the following row, and the last row gives False.
        ' Example: with flags T, F, T, T, the entry at 1 gives True, and the entries at 2 and 3
        ' give False. An entry not in the list gets index -1, so row 0 is inspected.
        If i < m_CastCollection.Count - 1 Then
          ShouldNotBeMoved = m_CastCollection(i + 1).IsChecked
        End If
      Else
        Dim crew As clsCrew = CType(obj, clsCrew)
        Dim i As Integer = m_CrewCollection.IndexOf(crew)
        If i < m_CrewCollection.Count - 1 Then
          ShouldNotBeMoved = m_CrewCollection(i + 1).IsChecked
        End If
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Function

  ''' <summary>
  ''' The channel name selects the target, and the message body goes straight to PasteCast or
  ''' PasteCrew, without the root-element test the clipboard paths apply; XML that fails to load is
  ''' reported there. Any other channel is reported as an error.
  ''' </summary>
  Private Sub m_listener_MessageReceived(sender As Object, e As XDMessageEventArgs) Handles m_listener.MessageReceived
    Try
      Select Case e.DataGram.Channel
        Case "SolmezaCast"
          PasteCast(e.DataGram.Message)
        Case "SolmezaCrew"
          PasteCrew(e.DataGram.Message)
        Case Else
          clsError.ShowError("Unexpected data type in m_listener_MessageReceived")
      End Select
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

End Class
