''' <summary>
''' "Property hinzufügen": a name and a value for a new custom (user defined) property.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Adds the property to SelDoc, or to the document of each selected occurrence, and closes; an
    ''' empty name is refused and the dialog stays open.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If TextBox1.Text.Trim.Length = 0 Then
                MessageBox.Show("Bitte einen Namen für die Property eingeben")
                Exit Sub
            End If
            If SelDoc IsNot Nothing Then
                SetUDP(SelDoc, TextBox1.Text.Trim, TextBox2.Text)
                Gwin.ReadProps(Gwin.GetPropSet(SelDoc))
            ElseIf MultiSelDocs IsNot Nothing Then
                For Each MyInvComp As Inventor.ComponentOccurrence In MultiSelDocs
                    SetUDP(MyInvComp.Definition.Document, TextBox1.Text.Trim, TextBox2.Text)
                Next
            End If
            Me.Close()
        Catch ex As Exception
            XMLSettings.Helper.ErrLog(ex.StackTrace)
        End Try
    End Sub
End Class
