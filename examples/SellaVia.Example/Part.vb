Imports SellaVia.Common

''' <summary>
''' A named part of the example's structure, as CompositeView shows it.
''' </summary>
Public Class Part
    Implements IComposite(Of Part)

    Private ReadOnly _Name As String
    Private ReadOnly _List As New List(Of Part)

    Public Sub New(ByVal Name As String)
        _Name = Name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property List() As IList(Of Part) Implements IComposite(Of Part).List
        Get
            Return _List
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _Name
    End Function
End Class
