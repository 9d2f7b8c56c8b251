Imports WindowsApplication1

Public Class InstallerTests
    <Fact>
    Public Sub WindowLoadsEulaAndTogglesIt()
        Using win As New Form1
            win.Show()
            Assert.Contains("LICENSE AGREEMENT", win.RichTextBox1.Text)
            Assert.False(win.Button1.Enabled)
            win.CheckBox1.Checked = True
            Assert.True(win.Button1.Enabled)
            win.CheckBox1.Checked = False
            Assert.False(win.Button1.Enabled)

            Handler(win, "LinkLabel1_LinkClicked", win.LinkLabel1, Nothing)
            Assert.True(win.RichTextBox1.Visible)
            Assert.False(win.TextBox1.Visible)
            Assert.Equal("Eula verbergen", win.LinkLabel1.Text)
            Handler(win, "LinkLabel1_LinkClicked", win.LinkLabel1, Nothing)
            Assert.False(win.RichTextBox1.Visible)
            Assert.True(win.TextBox1.Visible)
        End Using
    End Sub
End Class
