''' <summary>
''' Fills a list with each assembly this program references, giving name, version and load location;
''' assemblies that cannot be loaded are still listed, just without a location.
''' </summary>
Public Class frmLinkedAssemblies

    Private Sub frmLinkedAssemblies_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Linked Assemblies by " & Application.ProductName

        Me.ListView1.Items.Clear()
        For Each name As Reflection.AssemblyName In Reflection.Assembly.GetExecutingAssembly.GetReferencedAssemblies
            With Me.ListView1.Items.Add(name.Name)
                .SubItems.Add(name.Version.ToString)
                Try
                    .SubItems.Add(Reflection.Assembly.Load(name).Location)
                Catch
                End Try
            End With
        Next
    End Sub

End Class
