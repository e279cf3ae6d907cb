''' <summary>
''' Interface für ein Standard BTSys3 Projekt
''' </summary>
Public Interface IStructureProject

    ''' <summary>
    ''' BP Adressen. Ich denke bis BP4 reicht.
    ''' </summary>
    ''' <param name="Index">der IndexKey der BP Adresse</param>
    ''' <returns>z.B. "PROFI#ON\OPC_K2T#0,1,P0=0"</returns>
    Default Property BP(ByVal Index As Byte) As String

    ''' <summary>
    ''' Adresse zum angegebenen Index.
    ''' </summary>
    ''' <param name="Index">der IndexKey der Adresse</param>
    Property Adr(ByVal Index As Byte) As String

    ''' <summary>
    ''' Projektnummer Key
    ''' </summary>
    Property PrNr() As String

End Interface
