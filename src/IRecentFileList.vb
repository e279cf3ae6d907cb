''' <summary>
''' Interface für die Zuletzt geöffneten Projektfiles
''' </summary>
Public Interface IRecentFileList

    ''' <summary>
    ''' FileName des Projekts, welches geöffnet wurde
    ''' </summary>
    Event Click(ByVal FileName As String)

    ''' <summary>
    ''' Eigenschaft zum merken der anzuzeigenden Projekte.
    ''' </summary>
    Property MaxCount() As Byte

    ''' <summary>
    ''' fügt ein File zur Liste hinzu.
    ''' </summary>
    ''' <param name="FileName">Pfad der eingefügt werden soll</param>
    Sub Add(ByVal FileName As String)

    ''' <summary>
    ''' Speicher die liste der angezeigten Projekt(en).
    ''' </summary>
    Sub Save()
End Interface
