''' <summary>
''' A small RTF editor that starts the library: File keeps the recent files through LoadSave,
''' View opens the library's forms, Help starts a mail.
''' </summary>
Public Class MainForm
    Inherits Form
    Implements ILoadSave

    ''' <summary>
    ''' The box is filled with the document by LoadFile and written out by SaveFile, and its
    ''' Modified flag is what DataChanged reports.
    ''' </summary>
    Private ReadOnly _Document As New RichTextBox With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' Assigned only after the menu items exist, because LoadSave needs the File menu and the
    ''' anchor item; the Open, Save and Save As lambdas read this field only when clicked, so
    ''' creating them first is fine.
    ''' </summary>
    Private ReadOnly _Files As LoadSave

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for the rich text box, the clipboard and the
    ''' common dialogs.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New MainForm())
    End Sub

    Public Sub New()
        Text = "SellaVia Example"
        ClientSize = New Size(640, 480)

        Dim fileMenu As New ToolStripMenuItem("&File")
        fileMenu.DropDownItems.Add("&Open...", Nothing, Sub() _Files.Load())
        fileMenu.DropDownItems.Add("&Save", Nothing, Sub() _Files.Save())
        Dim saveAsItem As ToolStripMenuItem = fileMenu.DropDownItems.Add("Save &As...", Nothing, Sub() _Files.SaveAs())
        fileMenu.DropDownItems.Add(New ToolStripSeparator())
        fileMenu.DropDownItems.Add("E&xit", Nothing, Sub() Close())
        ' The recent files go in between Save As and Exit.
        _Files = New LoadSave(Me, fileMenu, saveAsItem)
        ' Puts the RTF pair ahead of whatever filter LoadSave already has; with the resource
        ' default this gives "Rich Text (*.rtf)|*.rtf|All Files (*.*)|*.*".
        _Files.Filter = "Rich Text (*.rtf)|*.rtf|" & _Files.Filter

        Dim viewMenu As New ToolStripMenuItem("&View")
        viewMenu.DropDownItems.Add("&Structure...", Nothing, AddressOf ShowStructure)
        viewMenu.DropDownItems.Add("&Linked assemblies...", Nothing, Sub() Call New frmLinkedAssemblies().ShowDialog())
        ' The log window is given the current document's file name; the tests show it clears
        ' itself when that file does not exist.
        viewMenu.DropDownItems.Add("L&og...", Nothing, Sub() Call New frmLog().Display(_Files.FileName))

        Dim helpMenu As New ToolStripMenuItem("&Help")
        ' The window title is passed along with the address.
        helpMenu.DropDownItems.Add("&Mail...", Nothing, Sub() EMail.Start("support@example.com", Text))

        MainMenuStrip = New MenuStrip()
        MainMenuStrip.Items.AddRange(New ToolStripItem() {fileMenu, viewMenu, helpMenu})
        ' The box is added before the menu strip: docking lays out the later-added strip first, so
        ' the filled box gets the space below it instead of sliding under the menu.
        Controls.Add(_Document)
        Controls.Add(MainMenuStrip)
    End Sub

    ''' <summary>
    ''' Shows the menus and their visible items as a composite.
    ''' </summary>
    Private Sub ShowStructure()
        ' Builds a three-level tree of Part objects: the form title, one child per top menu, and
        ' one grandchild per item. '&' marks are removed, so "&File" shows as "File". Separators
        ' have no text and hidden items are not Available, so neither is listed.
        Dim root As New Part(Text)
        ' The loop casts each top item to ToolStripMenuItem, which holds because only the three
        ' menus above are added to the strip.
        For Each menu As ToolStripMenuItem In MainMenuStrip.Items
            Dim menuPart As New Part(menu.Text.Replace("&", ""))
            For Each item As ToolStripItem In menu.DropDownItems
                If item.Available AndAlso item.Text <> "" Then menuPart.List.Add(New Part(item.Text.Replace("&", "")))
            Next
            root.List.Add(menuPart)
        Next
        Call New CompositeView().Display(root)
    End Sub

    ''' <summary>
    ''' The form closes only when SecurityQuestion returns True, and only then are the settings
    ''' saved; otherwise the close is cancelled and the document stays open.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If _Files.SecurityQuestion() Then
            _Files.SaveSettings()
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' LoadSave sets FileName before calling this. Clearing Modified afterwards keeps the fresh
    ''' load from counting as an unsaved change. Read errors come through as exceptions from
    ''' RichTextBox, not as a False result.
    ''' </summary>
    Public Function LoadFile() As Boolean Implements ILoadSave.LoadFile
        _Document.LoadFile(_Files.FileName)
        _Document.Modified = False
        Return True
    End Function

    ''' <summary>
    ''' Same order as LoadFile: write to the name LoadSave has chosen, then mark the text unchanged.
    ''' </summary>
    Public Function SaveFile() As Boolean Implements ILoadSave.SaveFile
        _Document.SaveFile(_Files.FileName)
        _Document.Modified = False
        Return True
    End Function

    ''' <summary>
    ''' True after any edit since the last load or save.
    ''' </summary>
    Public Function DataChanged() As Boolean Implements ILoadSave.DataChanged
        Return _Document.Modified
    End Function
End Class
