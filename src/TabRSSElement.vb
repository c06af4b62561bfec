''' <summary>
''' The RSS object's tab in the host's panel, where the user names the feed. One element is shared
''' by every object of its dllname: Reset binds it to another object.
''' </summary>
Public Class TabRSSElement
    Inherits UserControl

    Private m_rss As OBJRSS
    Private WithEvents m_txtName As New TextBox

    Public Sub New(ByVal rss As OBJRSS, ByVal objet As LMHypKernelWrp10.CLMObject)
        m_rss = rss
    End Sub

    Public Sub Init()
        Me.Dock = DockStyle.Fill
        Me.Controls.Add(New Label With {.Text = "RSS name", .AutoSize = True, .Location = New Point(8, 11)})
        m_txtName.SetBounds(90, 8, 200, 20)
        m_txtName.Text = m_rss.m_RSSName
        Me.Controls.Add(m_txtName)
    End Sub

    Public Sub Reset(ByVal rss As OBJRSS, ByVal objet As LMHypKernelWrp10.CLMObject)
        m_rss = rss
        m_txtName.Text = rss.m_RSSName
    End Sub

    Private Sub m_txtName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_txtName.TextChanged
        m_rss.m_RSSName = m_txtName.Text
    End Sub
End Class
