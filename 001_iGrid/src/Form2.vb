Imports DevComponents.AdvTree
''' <summary>
''' "Favoriten bearbeiten": every property name of the grid's groups, checked where it is a
''' favourite.
''' </summary>
Public Class Form2

    Sub New(ByVal nodes As NodeCollection)
        InitializeComponent()
        ' Each group's Tag holds all its property nodes, also those the current view hides.
        For Each group As Node In nodes
            If group.Tag Is Nothing Then Continue For
            For Each child As Node In CType(group.Tag, Node())
                If Not CheckedListBox1.Items.Contains(child.Text) Then
                    CheckedListBox1.Items.Add(child.Text, FavArray IsNot Nothing AndAlso FavArray.Contains(child.Text))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The checked names become the favourites, are stored and the grid's view is reapplied.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            FavArray = CheckedListBox1.CheckedItems.Cast(Of String).ToArray
            MySetting.SetValue("FAVORITEN", "Favoriten", Join(FavArray, ","))
            Gwin.aktualisieren()
            Me.Close()
        Catch ex As Exception
            XMLSettings.Helper.ErrLog(ex.StackTrace)
        End Try
    End Sub
End Class
