Namespace Common
    ''' <summary>
    ''' Ein Element einer Baumstruktur, wie CompositeView sie anzeigt. Wird vom Aufrufer implementiert.
    ''' </summary>
    Public Interface IComposite(Of T)

        ''' <summary>
        ''' Die Kinder des Elements, Nothing für ein Blatt.
        ''' </summary>
        ReadOnly Property List() As IList(Of T)

    End Interface
End Namespace
