''' <summary>
''' Wird Implementiert von einer Klas, die Daten Laden und Speichern muss.
''' </summary>
Public Interface ILoadSave
    ''' <summary>
    ''' Lädt die Datei.
    ''' </summary>
    ''' <returns>Ob das Laden funktioniert hat.</returns>
    Function LoadFile() As Boolean

    ''' <summary>
    ''' Speichert die Datei.
    ''' </summary>
    ''' <returns>Ob das Speichern funktioniert hat.</returns>
    Function SaveFile() As Boolean

    ''' <summary>
    ''' Gibt an, ob die Daten verändert wurden.
    ''' </summary>
    ''' <returns>Ob Daten verändert wurden.</returns>
    Function DataChanged() As Boolean
End Interface
