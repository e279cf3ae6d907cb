''' <summary>
''' Provides a class that allows File open and save operations 
''' </summary>
Public Class LoadSave
#Region "Create MRU Class"
    ''' <summary>
    ''' Shared by all constructors. It stays Nothing when no menu items are given, so every use
    ''' below checks for Nothing first. Its Click event reaches the handler at the end through
    ''' WithEvents.
    ''' </summary>
    Dim WithEvents _RecentFileList As IRecentFileList = Nothing
#End Region

    ''' <summary>
    ''' An empty name means the data has no file yet, which makes Save fall through to SaveAs.
    ''' </summary>
    Private _FileName As String = String.Empty
    Private _LoadSaveObj As ILoadSave
    ''' <summary>
    ''' The filter uses the dialog form "label|pattern". The default offers a single all-files
    ''' entry, and the same value feeds both the open and the save dialog.
    ''' </summary>
    Private _Filter As String = String.Format("{0} (*.*)|*.*", My.Resources.AllFiles)
    Private _MessageText As String = String.Empty
    Private _CaptionText As String = String.Empty

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    Public Property MessageText() As String
        Get
            ' An empty stored text falls back to the resource prompt, so setting an empty string
            ' restores the default question.
            If _MessageText.Length = 0 Then
                Return My.Resources.SaveChanges
            End If
            Return _MessageText
        End Get
        Set(ByVal value As String)
            _MessageText = value
        End Set
    End Property

    Public Property CaptionText() As String
        Get
            ' As with MessageText, an empty stored caption falls back to the resource caption.
            If _CaptionText.Length = 0 Then
                Return My.Resources.Save
            End If
            Return _CaptionText
        End Get
        Set(ByVal value As String)
            _CaptionText = value
        End Set
    End Property

#Region "Constructors LoadSave"
    ''' <summary>
    ''' Takes a recent list built by the caller, which may be Nothing to turn recent-file tracking
    ''' off.
    ''' </summary>
    Public Sub New(ByVal LoadSaveObj As ILoadSave, ByVal recentFileList As IRecentFileList)
        MyBase.New()

        _LoadSaveObj = LoadSaveObj
        _RecentFileList = recentFileList
    End Sub

    Public Sub New(ByVal LoadSaveObj As ILoadSave, ByVal RFLMnuItem As ToolStripMenuItem, ByVal RFLInsertmnuItem As ToolStripMenuItem)
        ' Limits the recent list to five entries when no maximum is given.
        Me.New(LoadSaveObj, RFLMnuItem, RFLInsertmnuItem, 5)
    End Sub

    Public Sub New(ByVal LoadSaveObj As ILoadSave, ByVal RFLMnuItem As ToolStripMenuItem, ByVal RFLInsertmnuItem As ToolStripMenuItem, ByVal RFLMaxFiles As Byte)
        MyBase.New()

        _LoadSaveObj = LoadSaveObj

        ' The list is built only when both menu items are supplied. If either is missing,
        ' recent-file tracking stays off.
        If Not RFLMnuItem Is Nothing And Not RFLInsertmnuItem Is Nothing Then
            _RecentFileList = New RecentFile_List(RFLMnuItem, RFLInsertmnuItem, RFLMaxFiles, "Recent_File_List")
        Else
            _RecentFileList = Nothing
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns True when the caller may go on and replace the current data. That happens when
    ''' nothing changed, when the user picks No, or when the user picks Yes and Save succeeds.
    ''' Cancel returns False, and so does a save that fails or whose dialog is cancelled.
    ''' </summary>
    Public Function SecurityQuestion() As Boolean
        'Ask to save data, after that save them or not or cancel operation
        If _LoadSaveObj.DataChanged() Then
            Select Case MessageBox.Show(MessageText, CaptionText, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Case DialogResult.Yes       'If the File must be saved
                    Return Save()
                Case DialogResult.No        'If the File must not be saved
                    Return True
                Case DialogResult.Cancel    'Operation must be cancel (no Data change)
                    Return False
            End Select
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' SecurityQuestion runs first so unsaved changes are handled before loading. The name is
    ''' stored before LoadFile runs, so it stays set even if LoadFile returns False. Only a
    ''' successful load is added to the recent list. A missing file is shown in a message box and
    ''' gives False.
    ''' </summary>
    Public Function Load(ByVal FileName As String) As Boolean
        If SecurityQuestion() Then
            Try
                _FileName = FileName
                If Not _LoadSaveObj.LoadFile() Then Return False
                If Not (_RecentFileList Is Nothing) Then
                    _RecentFileList.Add(_FileName)
                End If
                Return True
            Catch ex As System.IO.FileNotFoundException
                System.Windows.Forms.MessageBox.Show(ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Follows the same flow as the named overload, but the name comes from an open dialog.
    ''' Cancelling the dialog returns False and leaves the stored name unchanged.
    ''' </summary>
    Public Function Load() As Boolean
        If SecurityQuestion() Then
            Dim _FileOpen As New OpenFileDialog
            'Set filter
            _FileOpen.Filter = _Filter
            'Start file open dialog
            If _FileOpen.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    _FileName = _FileOpen.FileName
                    If Not _LoadSaveObj.LoadFile() Then Return False
                    If Not (_RecentFileList Is Nothing) Then
                        _RecentFileList.Add(_FileName)
                    End If
                    Return True
                Catch ex As System.IO.FileNotFoundException
                    System.Windows.Forms.MessageBox.Show(ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Function Save() As Boolean
        ' With no name yet, for example for new data, the save dialog is used to get one.
        If _FileName = "" Then
            Return SaveAs()
        Else
            ' The recent list is updated only after SaveFile reports success.
            If Not _LoadSaveObj.SaveFile() Then Return False
            'Add the file to RecentFileList
            If Not (_RecentFileList Is Nothing) Then
                _RecentFileList.Add(_FileName)
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Always shows the dialog, even when a name is already set. The chosen name replaces the
    ''' stored one before SaveFile is called, so it is kept even if the save fails.
    ''' </summary>
    Public Function SaveAs() As Boolean
        Dim _FileSave As New SaveFileDialog
        _FileSave.Filter = _Filter
        If _FileSave.ShowDialog = Windows.Forms.DialogResult.OK Then
            _FileName = _FileSave.FileName
            If Not _LoadSaveObj.SaveFile() Then Return False
            'Add the file to RecentFileList
            If Not (_RecentFileList Is Nothing) Then
                _RecentFileList.Add(_FileName)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Persists only the recent list, when there is one.
    ''' </summary>
    Public Sub SaveSettings()
        If Not (_RecentFileList Is Nothing) Then
            _RecentFileList.Save()
        End If
    End Sub

#Region "Events Recent_File_List"
    ''' <summary>
    ''' Clicking a recent entry reloads that file through Load, which first asks about unsaved
    ''' changes.
    ''' </summary>
    Private Sub _RecentFileList_Click(ByVal FileName As String) Handles _RecentFileList.Click
        Dim Fi As New System.IO.FileInfo(FileName)
        Try
            Load(FileName)
        Catch ex As System.IO.FileNotFoundException
            System.Windows.Forms.MessageBox.Show(ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
