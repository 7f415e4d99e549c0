Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Drives the Options form directly. Each test gets a freshly shown form, reaches the form's menu
''' handlers by reflection, and answers any modal dialog a handler opens from a timer. The
''' remembered icon-set path lives in Config, so it is cleared before and after every test.
''' </summary>
Public Class OptionsTests
    Implements IDisposable

    Private ReadOnly dialog As Options
    ''' <summary>
    ''' Each test instance gets its own folder, so saved icon sets never collide between tests and
    ''' Dispose can delete the folder whole.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "mytools-icons-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' Clears the remembered icon-set file before the form is created, so the form starts from
        ' its built-in Refresh and FlipIconWatched icons.
        SetConfigured("")
        dialog = New Options()
        dialog.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
        ' Clears the remembered path again, so a later form does not look for a file in the folder
        ' that the next line deletes.
        SetConfigured("")
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Writes the remembered icon-set path through a new Config and saves it. This is the setting
    ''' the tests expect the form to read on open and write on save or load.
    ''' </summary>
    Private Shared Sub SetConfigured(ByVal file As String)
        Dim config As New Config()
        config.IconConfig = file
        config.Save()
    End Sub

    Private Shared Function Configured() As String
        Return New Config().IconConfig
    End Function

    Private Sub Click(ByVal menuItem As String)
        ' Finds the private handler whose name starts with the menu item name plus "_Click", and
        ' takes the first match. Invoking it replaces a real click, so no visible menu is needed.
        Dim handler = dialog.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(m) m.Name.StartsWith(menuItem & "_Click"))
        handler.Invoke(dialog, {dialog, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs the handler and answers the modal dialog that it opens, as a user would.
    ''' </summary>
    Private Sub ClickAndAnswer(ByVal menuItem As String, ByVal answer As Action(Of Form))
        Dim answered As Boolean = False
        ' A Windows Forms timer ticks on the UI thread, and a modal dialog runs its own message
        ' loop. The tick therefore fires while Click below is still blocked inside that dialog.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    ' The first visible form other than the options form is taken as the dialog.
                    ' The flag and Stop make sure it is answered only once, even if another tick
                    ' is already queued.
                    If f IsNot dialog AndAlso f.Visible AndAlso Not answered Then
                        answered = True
                        timer.Stop()
                        answer(f)
                        Return
                    End If
                Next
            End Sub
        timer.Start()
        ' Returns only when the handler returns, which for a modal dialog is after the answer has
        ' closed it.
        Click(menuItem)
        ' If the handler opened no dialog, the timer is still disposed here, answered stays false
        ' and the assertion fails.
        timer.Dispose()
        Assert.True(answered)
    End Sub

    Private Shared Sub Press(ByVal f As Form, ByVal button As String)
        ' Finds the button by its caption, so captions such as "OK", "Yes" or "Save" must match
        ' exactly.
        f.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
    End Sub

    ''' <summary>
    ''' Types the file name into a file dialog and presses its button.
    ''' </summary>
    Private Shared Function FileAnswer(ByVal file As String, ByVal button As String) As Action(Of Form)
        ' Returns the answer instead of running it, so ClickAndAnswer can apply it later to
        ' whichever dialog appears.
        Return Sub(f)
                   ' The file name box is the dialog's one editable combo box.
                   Dim names = f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                   names.Text = file
                   Press(f, button)
               End Sub
    End Function

    Private ReadOnly Property Names As String()
        Get
            ' Sub-item 0 holds the icon name, and the order follows the list view, which the move
            ' and delete tests rely on.
            Return dialog.listView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(0).Text).ToArray()
        End Get
    End Property

    Private ReadOnly Property Message As String
        Get
            ' Reads the status label from the private "message" field, whose text reports the
            ' outcome of the last add or edit.
            Return CType(dialog.GetType().GetField("message", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog), Label).Text
        End Get
    End Property

    Private Sub SaveTo(ByVal file As String)
        ClickAndAnswer("saveIconSetToolStripMenuItem", FileAnswer(file, "Save"))
    End Sub

    <Fact>
    Public Sub Open_ShowsTheDefaultsThenTheFileSavedLastTime()
        ' With no remembered file, the form shows the two built-in icons, each with one large
        ' image, and selects the first.
        Assert.Equal({"Refresh", "FlipIconWatched"}, Names)
        Assert.Equal(2, dialog.listView1.LargeImageList.Images.Count)
        Assert.True(dialog.listView1.Items(0).Selected)
        Dim file As String = Path.Combine(folder, "set.xml")
        ' Sub-items 6 and 7 are edited directly, so the save has to carry both plain text and
        ' XML-special characters through a reopen.
        dialog.listView1.Items(1).SubItems(6).Text = "Not yet"
        dialog.listView1.Items(0).SubItems(7).Text = "Reload & <go>"
        SaveTo(file)
        Using reopened As New Options()
            reopened.Show()
            Assert.Equal(2, reopened.listView1.Items.Count)
            Assert.Equal("Not yet", reopened.listView1.Items(1).SubItems(6).Text)
            Assert.Equal("Reload & <go>", reopened.listView1.Items(0).SubItems(7).Text)
        End Using
        ' Saving records the chosen file as the remembered set, which is why the reopened form
        ' showed the edited text.
        Assert.Equal(file, Configured())
        ' Bare names stand for the images of the dialog's own Icons folder.
        IO.File.WriteAllText(file, "<Collection><Icon Type=""Icon""><ID>0</ID><Name>Bare</Name><Command>Go</Command><Toolbar>Main</Toolbar>" &
                             "<Tooltip></Tooltip><LargeIconPath>Default32</LargeIconPath><SmallIconPath>Default16</SmallIconPath></Icon></Collection>")
        Using reopened As New Options()
            reopened.Show()
            Assert.Equal("Bare", reopened.listView1.Items(0).SubItems(0).Text)
            Assert.Equal(1, reopened.listView1.SmallImageList.Images.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AddAnIcon()
        ' Filling every field with the bundled default images adds a third icon at the end, whose
        ' image index is 2 after the two existing ones.
        ClickAndAnswer("addToolStripMenuItem",
            Sub(f)
                Dim edit = CType(f, EditIcon)
                edit.iconname.Text = "Print"
                edit.cmdpath.Text = "Print"
                edit.toolbar.Text = "Main"
                edit.lpath.Text = MyTools.MyTools.mcpath & "Icons/Default32.png"
                edit.spath.Text = MyTools.MyTools.mcpath & "Icons/Default16.png"
                Press(edit, "OK")
            End Sub)
        Assert.Equal({"Refresh", "FlipIconWatched", "Print"}, Names)
        Assert.Equal(2, dialog.listView1.Items(2).ImageIndex)
        Assert.Equal("Icon added.", Message)
        ' Pressing OK on an empty dialog is rejected: the message reports an error and the count
        ' stays at three.
        ClickAndAnswer("addToolStripMenuItem", Sub(f) CType(f, EditIcon).ok.PerformClick())
        Assert.Equal("Error adding icon.", Message)
        Assert.Equal(3, dialog.listView1.Items.Count)
    End Sub

    <Fact>
    Public Sub EditTheSelectedIcon_OnlyWithTheRequiredFields()
        ClickAndAnswer("editToolStripMenuItem",
            Sub(f)
                Dim edit = CType(f, EditIcon)
                Assert.Equal("Refresh", edit.iconname.Text)
                ' The first icon is a plain one, so the flip-tag box is hidden.
                Assert.False(edit.fliptagvalue.Visible)
                edit.cmdpath.Text = "Reload"
                Press(edit, "OK")
            End Sub)
        Assert.Equal("Reload", dialog.listView1.Items(0).SubItems(1).Text)
        Assert.Equal("Icon updated.", Message)
        ' A cleared command rejects the whole edit, so the toolbar change made in the same dialog
        ' is not applied either.
        ClickAndAnswer("editToolStripMenuItem",
            Sub(f)
                Dim edit = CType(f, EditIcon)
                edit.cmdpath.Text = ""
                edit.toolbar.Text = "Other"
                Press(edit, "OK")
            End Sub)
        Assert.Equal("Icon unchanged.", Message)
        Assert.Equal("Main", dialog.listView1.Items(0).SubItems(2).Text)
        ' Selecting the second icon, a flip icon, shows the flip-tag box and disables the name
        ' field.
        dialog.listView1.Items(1).Selected = True
        ClickAndAnswer("editToolStripMenuItem",
            Sub(f)
                Dim edit = CType(f, EditIcon)
                Assert.True(edit.fliptagvalue.Visible)
                Assert.False(edit.iconname.Enabled)
                edit.floptagvalue.Text = "Not yet"
                Press(edit, "OK")
            End Sub)
        Assert.Equal("Not yet", dialog.listView1.Items(1).SubItems(6).Text)
        ClickAndAnswer("editToolStripMenuItem",
            Sub(f)
                Dim edit = CType(f, EditIcon)
                ' An empty flip tag rejects the edit, so the tooltip typed alongside it is dropped
                ' and sub-items 5 and 7 keep their old text.
                edit.fliptagvalue.Text = ""
                edit.tooltip.Text = "changed"
                Press(edit, "OK")
            End Sub)
        Assert.Equal("Watched", dialog.listView1.Items(1).SubItems(5).Text)
        Assert.Equal("Watched or not", dialog.listView1.Items(1).SubItems(7).Text)
        ClickAndAnswer("editToolStripMenuItem",
            Sub(f)
                Dim edit = CType(f, EditIcon)
                ' A bare image name is accepted as the small icon path and stored as typed.
                edit.spath.Text = "Default16"
                Press(edit, "OK")
            End Sub)
        Assert.Equal("Icon updated.", Message)
        Assert.Equal("Default16", dialog.listView1.Items(1).SubItems(4).Text)
    End Sub

    <Fact>
    Public Sub MoveTheSelectedIconUpAndDown()
        dialog.listView1.Items(1).Selected = True
        ' Moving the second icon up puts it on top. A second move at the top changes nothing and
        ' leaves it selected at index 0.
        Click("moveUpToolStripMenuItem1")
        Assert.Equal({"FlipIconWatched", "Refresh"}, Names)
        Click("moveUpToolStripMenuItem1")
        Assert.Equal({"FlipIconWatched", "Refresh"}, Names)
        Assert.Equal(0, dialog.listView1.SelectedIndices(0))
        ' Moving down mirrors this, and a second move down at the bottom is ignored.
        Click("moveDownToolStripMenuItem1")
        Assert.Equal({"Refresh", "FlipIconWatched"}, Names)
        Click("moveDownToolStripMenuItem1")
        Assert.Equal({"Refresh", "FlipIconWatched"}, Names)
    End Sub

    <Fact>
    Public Sub DeleteTheSelectedIcon_AndStartANewList()
        dialog.listView1.Items(1).Selected = True
        ' Answering No to the confirmation keeps both icons.
        ClickAndAnswer("deleteSelectedToolStripMenuItem", Sub(f) Press(f, "No"))
        Assert.Equal(2, dialog.listView1.Items.Count)
        ' The selected icon goes, even when an earlier icon has the same name.
        dialog.listView1.Items(1).Name = "Refresh"
        ClickAndAnswer("deleteSelectedToolStripMenuItem", Sub(f) Press(f, "Yes"))
        Assert.Equal({"Refresh"}, Names)
        ' After the delete, the remaining icon becomes the selection.
        Assert.True(dialog.listView1.Items(0).Selected)
        ' New asks for confirmation and, on Yes, empties the list.
        ClickAndAnswer("newToolStripMenuItem", Sub(f) Press(f, "Yes"))
        Assert.Empty(Names)
    End Sub

    <Fact>
    Public Sub LoadAnIconSet_RememberedOnlyWhenItLoads()
        Dim file As String = Path.Combine(folder, "saved.xml")
        dialog.listView1.Items(1).SubItems(5).Text = "Seen"
        SaveTo(file)
        ' Load Defaults discards the unsaved "Seen" tag, so only the later load from the file can
        ' bring it back.
        Click("loadDefaultsToolStripMenuItem")
        Assert.Equal("Watched", dialog.listView1.Items(1).SubItems(5).Text)
        ' Clearing the remembered path first shows that it is the load that records the file.
        SetConfigured("")
        ClickAndAnswer("loadIconSetToolStripMenuItem", FileAnswer(file, "Open"))
        Assert.Equal({"Refresh", "FlipIconWatched"}, Names)
        Assert.Equal("Seen", dialog.listView1.Items(1).SubItems(5).Text)
        Assert.Equal(file, Configured())
        Dim broken As String = Path.Combine(folder, "broken.xml")
        IO.File.WriteAllText(broken, "<Collection><Icon Type=""Icon""><Name>x</Name></Icon></Collection>")
        ' A file whose icon lacks the other elements fails to load, and the remembered path stays
        ' at the last file that loaded.
        ClickAndAnswer("loadIconSetToolStripMenuItem", FileAnswer(broken, "Open"))
        Assert.Equal(file, Configured())
    End Sub

    <Fact>
    Public Sub SaveThenExit_WritesTheSetAndCloses()
        Dim file As String = Path.Combine(folder, "exit.xml")
        ClickAndAnswer("saveThenExitToolStripMenuItem",
            Sub(f)
                ' Fills in the save dialog, then starts a second timer for the notice that follows
                ' the save. The outer timer has already stopped, so it cannot answer that box.
                FileAnswer(file, "Save")(f)
                Dim notice As New Timer With {.Interval = 50}
                AddHandler notice.Tick, Sub()
                                            For Each box As Form In Application.OpenForms
                                                ' The notice is matched by its exact title, trailing
                                                ' comma included.
                                                If box.Text = "Icons Saved," Then notice.Stop() : Press(box, "OK") : Return
                                            Next
                                        End Sub
                notice.Start()
            End Sub)
        Assert.True(IO.File.Exists(file))
        ' Each icon's fields are saved as elements, here the flip icon's default flop tag.
        Assert.Contains("<FlopTagValue>Unwatched</FlopTagValue>", IO.File.ReadAllText(file))
        Assert.Equal(file, Configured())
        ' Save then Exit hides the form once the file is written.
        Assert.False(dialog.Visible)
    End Sub

    <Fact>
    Public Sub LoadDefaults_ReplacesTheList()
        ' Load Defaults replaces the list whole rather than only adding back the missing icon.
        dialog.listView1.Items.RemoveAt(0)
        Click("loadDefaultsToolStripMenuItem")
        Assert.Equal({"Refresh", "FlipIconWatched"}, Names)
    End Sub

    <Fact>
    Public Sub Views_LargeSmallAndDetails()
        Click("iconsToolStripMenuItem")
        Assert.Equal(View.LargeIcon, dialog.listView1.View)
        Click("smallIconsToolStripMenuItem")
        Assert.Equal(View.SmallIcon, dialog.listView1.View)
        ' The flip-tags view relabels column 3, and Details restores the large-icon-path heading.
        Click("flipTagsToolStripMenuItem")
        Assert.Equal("Flip Tag Value", dialog.listView1.Columns(3).Text)
        Click("detailsToolStripMenuItem")
        Assert.Equal(View.Details, dialog.listView1.View)
        Assert.Equal("Large Icon (32 x 32) Path", dialog.listView1.Columns(3).Text)
    End Sub

    <Fact>
    Public Sub ExitWithoutSaving()
        Dim file As String = Path.Combine(folder, "kept.xml")
        SaveTo(file)
        Dim saved As String = IO.File.ReadAllText(file)
        ' Only the on-screen order changes. Exiting without saving leaves the file and the
        ' remembered path untouched, so a reopened form shows the saved order.
        Click("moveDownToolStripMenuItem1")
        Assert.Equal({"FlipIconWatched", "Refresh"}, Names)
        Click("exitWithoutSavingToolStripMenuItem")
        Assert.False(dialog.Visible)
        Assert.Equal(saved, IO.File.ReadAllText(file))
        Assert.Equal(file, Configured())
        Using reopened As New Options()
            reopened.Show()
            Assert.Equal("Refresh", reopened.listView1.Items(0).SubItems(0).Text)
        End Using
    End Sub

End Class
