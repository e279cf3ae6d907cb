Imports System.Windows.Forms

''' <summary>
''' Item slot 0 is the separator, and file paths live in slots 1 to MaxCount. Index 0 of m_FileList
''' stays unused.
''' </summary>
Public Class RecentFile_List
    Implements IRecentFileList

    'Aanzahl der Dateinamen
    Private m_MaxCount As Byte
    'Array deraktuellen Datei-Pfade
    Private m_FileList(9) As String
    'Das Kontextmenue welches die Dateinamen aufnehmen soll
    Private m_mnuItemFileList(9) As ToolStripItem
    'Akktuelle Anzahl der Dateinamen
    Private m_Count As Integer
    'Name Der Datei-Listen
    Private m_Recent_File_List As String

    'Events
    Public Event Click As IRecentFileList.ClickEventHandler Implements IRecentFileList.Click

    'Das "Array-Property" mit der Anzahl soll von "0...9" sein um den Array-index abzubilden
    Public Property MaxCount() As Byte Implements IRecentFileList.MaxCount
        Get
            ' Assignments are ignored. The count is fixed by the constructor.
            Return m_MaxCount
        End Get
        Set(ByVal Value As Byte)
        End Set
    End Property

    'Die Dateinamenliste duch Index "0...9"; Index 0 ist der Separator und gibt Nothing
    Default Public ReadOnly Property MnuItem(ByVal Index As Byte) As ToolStripMenuItem
        Get
            Return TryCast(m_mnuItemFileList(Index), ToolStripMenuItem)
        End Get
    End Property

    Public Sub New(ByRef MnuItem As ToolStripMenuItem, ByRef InsertmnuItem As ToolStripMenuItem, Optional ByVal MaxFiles As Byte = 5, Optional ByVal Recent_File_List As String = "Recent_File_List")

        ' If InsertmnuItem is not in the menu, IndexOf returns -1 and the list is inserted at the
        ' top.
        MyClass.New(MnuItem, MnuItem.DropDownItems.IndexOf(InsertmnuItem) + 1, MaxFiles, Recent_File_List)

    End Sub

    Public Sub New(ByRef MnuItem As ToolStripMenuItem, ByVal InsertItemIndex As Integer, Optional ByVal MaxFiles As Byte = 5, Optional ByVal Recent_File_List As String = "Recent_File_List")

        m_Recent_File_List = Recent_File_List
        m_MaxCount = MaxFiles
        ' Capped at 9 because the arrays hold 10 slots and slot 0 is the separator.
        If m_MaxCount > 9 Then m_MaxCount = 9

        'SeparatorMenuItem erzeugen und an das angegebene Menue einfuegen
        m_mnuItemFileList(0) = New ToolStripSeparator
        MnuItem.DropDownItems.Insert(InsertItemIndex, m_mnuItemFileList(0))

        'm_MaxCount Dateienmenus erzeuge und in das angegebene Menu einfuegen
        Dim i As Integer
        ' All nine items are always created. Load hides them, and Add only shows slots up to
        ' m_Count, so items beyond MaxCount stay hidden.
        For i = 1 To m_mnuItemFileList.GetUpperBound(0)
            m_mnuItemFileList(i) = New ToolStripMenuItem(i.ToString & " File", Nothing, AddressOf m_mnuItemFileList_Click)
            MnuItem.DropDownItems.Insert(InsertItemIndex + i, m_mnuItemFileList(i))
        Next
        'from registry
        Call Load()

    End Sub

    'Das Ereignis tritt nur bei den MenuItems auf von "m_mnuFileList(0)" bis "m_mnuFileList(m_MaxCount)"
    Private Sub m_mnuItemFileList_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        For i = 1 To m_mnuItemFileList.GetUpperBound(0)
            ' The item is found by reference, and the path at the same index is raised.
            If m_mnuItemFileList(i) Is sender Then
                RaiseEvent Click(m_FileList(i))
                Exit Sub
            End If
        Next

    End Sub

    'Die Liste aus der Registry auffiueden
    Private Sub Load()

        Dim i As Integer
        Dim strfilename As String

        m_Count = 0
        'Alle MenuItems invisible setzen
        For i = 0 To m_mnuItemFileList.GetUpperBound(0)
            m_mnuItemFileList(i).Visible = False

        Next
        ' Reads from the highest key down, so File_1 is added last and ends up at the top in the
        ' saved order. Empty values are skipped.
        For i = m_MaxCount To 1 Step -1

            strfilename = CStr(Setting.GetValue(m_Recent_File_List, "File_" & i, ""))
            If Not strfilename = "" Then Call Add(strfilename)

        Next

    End Sub

    'Hinzufuegen einer Datei-Position
    Public Sub Add(ByVal FileName As String) Implements IRecentFileList.Add

        Dim i As Integer
        Dim inr As Integer

        ' Empty names are ignored.
        If Not FileName = "" Then

            ' inr stays 0 when the name is new. Otherwise it holds the index of the last match.
            inr = 0
            'Gucken ob die Datei schon in der Liste vorkommt
            For i = 1 To m_MaxCount
                'gleichen Pfad --> Groß/Kleinschreibung ignorieren !
                If Not m_FileList(i) = "" AndAlso FileName.ToUpper = m_FileList(i).ToUpper Then
                    inr = i
                End If
            Next

            'Ist noch nicht vorhanden
            If inr = 0 Then
                'neue Datei oben einfuegen
                'Wurde maximale anzahl nicht erreicht gibt einen eintrag mehr
                If m_Count = 0 And m_MaxCount > 0 Then
                    'Separator anzeigen
                    m_mnuItemFileList(0).Visible = True
                    ' The first entry makes the separator and item 1 visible.
                    m_mnuItemFileList(1).Visible = True
                End If
                'Menues umordnen
                If m_Count < m_MaxCount Then m_Count = m_Count + 1
                ' When the list is full, m_Count stays at MaxCount and the last entry is
                ' overwritten. For example, with 5 of 5 entries, slot 5 takes slot 4 and the old
                ' slot 5 is dropped.
                For i = m_Count To 2 Step -1
                    m_FileList(i) = m_FileList(i - 1)
                    m_mnuItemFileList(i).Text = "&" & i & " " & MaxDirLen(m_FileList(i), 50)
                    m_mnuItemFileList(i).Visible = True
                Next
            Else
                'alte Dateien nach oben schieben
                For i = inr To 2 Step -1
                    ' A known name moves to the top. The entries above it shift down one, and the
                    ' count and visibility stay unchanged.
                    m_FileList(i) = m_FileList(i - 1)
                    'Menu umordnen
                    m_mnuItemFileList(i).Text = "&" & i & " " & MaxDirLen(m_FileList(i), 50)
                Next
            End If
            'neue Datei oben
            If m_MaxCount > 0 Then
                ' With MaxCount 0 nothing is stored or shown.
                m_FileList(1) = FileName
                m_mnuItemFileList(1).Text = "&" & 1 & " " & MaxDirLen(m_FileList(1), 50)
            End If
        End If

    End Sub

    'Max Dir length
    Private Function MaxDirLen(ByVal Pfad As String, ByVal MaxSize As Byte) As String

        'Laenge verkuerzen
        Dim strAusgabe As String = Pfad
        ' Keeps the first segment and the file name, then adds parent folders nearest the file
        ' first while they fit. For example,
        ' "C:\Data\Projects\Alpha\Reports\Quarterly\summary_of_results.txt" (63 characters)
        ' becomes "C:\...\Reports\Quarterly\summary_of_results.txt" (47 characters).
        If Not Pfad.Length <= MaxSize Then

            Dim strArray() As String = Pfad.Split(New Char() {"\"c})
            Dim strDir As String = strArray(0) & "\...\"
            Dim intBasis As Integer = strDir.Length
            strDir = strDir & strArray(strArray.GetUpperBound(0))
            Dim i As Integer
            For i = strArray.GetUpperBound(0) - 1 To 1 Step -1
                If strDir.Length + strArray(i).Length + 1 <= MaxSize Then
                    'Dir einsetzen
                    strDir = strDir.Insert(intBasis, strArray(i) & "\")
                Else
                    Exit For
                End If
            Next
            If strDir.Length > MaxSize Then
                ' If even the shortest form is too long, it is cut to exactly MaxSize, ending in
                ' "...".
                strDir = strDir.Substring(0, MaxSize - 3) & "..."
            End If
            strAusgabe = strDir

        End If

        Return strAusgabe

    End Function

    'Liste in die Reigistry speichern
    Public Sub Save() Implements IRecentFileList.Save

        Dim i As Byte

        ' Writes keys File_1 to File_MaxCount, matching the keys Load reads.
        For i = 1 To m_MaxCount

            Setting.SetValue(m_Recent_File_List, "File_" & i, m_FileList(i))

        Next

    End Sub

End Class
