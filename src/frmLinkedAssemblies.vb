' Fills a list with each assembly referenced by the running assembly: name, version and, when it
' loads, its file location.
Imports System.Reflection

Public Class frmLinkedAssemblies

    Private Sub frmLinkedAssemblies_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Text = "Linked Assemblies by " & Application.ProductName

        ListView1.Items.Clear()
        Dim halItem As ListViewItem
        Dim r As AssemblyName

        For Each r In System.Reflection.Assembly.GetExecutingAssembly.GetReferencedAssemblies
            halItem = ListView1.Items.Add(r.Name)
            halItem.SubItems.Add(r.Version.ToString)
            ' DLL
            Try
                ' An assembly that fails to load leaves its location column empty.
                halItem.SubItems.Add(Assembly.Load(r).Location)
            Catch

            End Try
        Next

    End Sub
End Class
