''' <summary>
''' The example host: plays the web-site editor's part for LMRSS. Arguments: the web folder and the
''' page file (made when missing).
''' </summary>
Public Class HostForm
    Inherits Form

    ''' <summary>
    ''' The one kernel given to every object that NewObject creates. The constructor sets its
    ''' WebPath, and Publish writes index.html into that folder.
    ''' </summary>
    Private m_kernel As New LMHypKernelWrp10.CLMKernel
    Private m_page As String
    ''' <summary>
    ''' The order of this list is the layout order. Item i is drawn in column X(i) on the canvas,
    ''' takes that same left and z-index i in the published page, and is saved in this order.
    ''' </summary>
    Private m_objects As New List(Of LMRSS.OBJRSS)
    ''' <summary>
    ''' ShowInfo reads this object on every idle pass. The constructor therefore calls ShowObject
    ''' before it adds the Idle handler, so this is never Nothing when ShowInfo runs.
    ''' </summary>
    Private m_current As LMRSS.OBJRSS
    Private m_rssTab As New TabPage("RSS")
    Private m_optionsTab As New HostOptionsTab With {.Name = "Options", .Dock = DockStyle.Fill}
    Private m_positionTab As New HostPositionTab With {.Name = "Position", .Dock = DockStyle.Fill}
    Private m_grid As New PropertyGrid With {.Name = "Properties", .Dock = DockStyle.Fill}
    Private WithEvents m_canvas As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private m_info As New Label With {.AutoSize = True}
    Private m_frame As New CheckBox With {.Text = "Frame"}

    <STAThread>
    Public Shared Sub Main(ByVal args As String())
        ' The first argument is the web folder and the second is the page file. With fewer than
        ' two arguments, args(1) throws before any form is built.
        Application.Run(New HostForm(args(0), args(1)))
    End Sub

    Public Sub New(ByVal webFolder As String, ByVal page As String)
        IO.Directory.CreateDirectory(webFolder)
        ' The folder is normalised to a full path with exactly one trailing separator, so "web"
        ' and "web\" both give the same WebPath. Publish appends "index.html" straight onto it,
        ' and FileToRelatifPathWeb strips it as a prefix.
        m_kernel.WebPath = IO.Path.GetFullPath(webFolder).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        m_page = page
        If IO.File.Exists(page) Then
            Dim fio As New KernFileIO.KernFileIO(page, False)
            ' Each object is its marker line, then what its Save wrote.
            Do While fio.LoadStringW("")
                ' The marker line that LoadStringW read is thrown away. Load then reads the rest
                ' of the object, and loaded objects keep the order in which SavePage wrote them.
                NewObject().Load(fio)
            Loop
            fio.Close()
        End If
        ' A missing or empty page still yields one object, so m_objects.Last() and m_current
        ' always have a value.
        If m_objects.Count = 0 Then NewObject()

        Dim tabs As New TabControl With {.Dock = DockStyle.Right, .Width = 340}
        tabs.TabPages.Add(m_rssTab)
        For Each tab As Control In New Control() {m_optionsTab, m_positionTab, m_grid}
            ' Each control's Name serves as both the tab key and the tab title, which is how the
            ' page is found again on the next line.
            tabs.TabPages.Add(tab.Name, tab.Name)
            tabs.TabPages(tab.Name).Controls.Add(tab)
        Next
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.AddRange(New Control() {NewButton("Save", AddressOf SavePage), NewButton("Publish", AddressOf Publish), NewButton("Duplicate", AddressOf Duplicate), m_frame, m_info})
        ' Docking is applied in reverse z-order and index 0 docks last. The Fill canvas comes
        ' first, so it takes the space left after the bar and the tab strip have docked.
        Controls.AddRange(New Control() {m_canvas, tabs, bar})
        Text = "LMRSS example host"
        Size = New Size(800, 500)
        ' After a load this is the last object read from the page.
        ShowObject(m_objects.Last())
        ' Idle fires often. ShowInfo only assigns Text when the string has changed, which avoids a
        ' repaint on every pass.
        AddHandler Application.Idle, AddressOf ShowInfo
    End Sub

    Private Function NewButton(ByVal text As String, ByVal click As EventHandler) As Button
        Dim b As New Button With {.Text = text}
        AddHandler b.Click, click
        Return b
    End Function

    Private Function NewObject() As LMRSS.OBJRSS
        ' The name is "RSS" followed by the list count plus one, so the third object created is
        ' RSS3. Every object is given dllname "LMRSS".
        Dim objet As New LMHypKernelWrp10.CLMObject(m_kernel) With {.objectname = "RSS" & (m_objects.Count + 1), .dllname = "LMRSS"}
        Dim obj As New LMRSS.OBJRSS()
        ' The default size is written into the wrapper before Init receives it.
        obj.GetDefaultWH(objet.w, objet.h)
        obj.Init(objet)
        m_objects.Add(obj)
        Return obj
    End Function

    Private Sub ShowObject(ByVal obj As LMRSS.OBJRSS)
        m_current = obj
        ' The tab element is shared by every object of this dllname, so this call rebinds it to
        ' obj rather than building a new one.
        obj.ShowTabElement(m_rssTab)
        obj.SetTabOptions(m_optionsTab)
        obj.SetTabPosition(m_positionTab)
        m_grid.SelectedObject = obj.GetPropertyClass()
        m_canvas.Invalidate()
    End Sub

    ' The line naming the current object, and how the editor handles it.
    Private Sub ShowInfo(ByVal sender As Object, ByVal e As EventArgs)
        Dim move As Boolean
        ' Only the move flag is used. The other ByRef arguments are literals, so whatever the
        ' object writes to them is discarded.
        m_current.GetAnchorFlags(move, False, False, False, False, False)
        Dim info As String = m_current.ObjectName & " (" & m_current.GetPresetName() & "): " & m_current.GetInfo() &
            "  [move " & move & ", mouse " & m_current.WantDefaultMouseEvents() & ", control bar " & m_current.WantDefaultControlBarActions() & "]"
        If m_info.Text <> info Then m_info.Text = info
    End Sub

    Private Function X(ByVal i As Integer) As Integer
        ' Column left edges step by 50 from 20, giving 20, 70 and 120 for i = 0, 1 and 2. Publish
        ' uses the same values, so the page matches the canvas. Objects wider than 50 overlap the
        ' next column.
        Return 20 + 50 * i
    End Function

    Private Sub m_canvas_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles m_canvas.Paint
        For i As Integer = 0 To m_objects.Count - 1
            m_objects(i).Draw(e.Graphics, X(i), 20, m_objects(i).m_objectwrp.w, m_objects(i).m_objectwrp.h)
            ' DrawThumbnail only receives a size and draws at the origin, so the origin is moved
            ' below the object first. ResetTransform keeps the next Draw in untranslated
            ' coordinates.
            e.Graphics.TranslateTransform(X(i), 60)
            m_objects(i).DrawThumbnail(e.Graphics, 16, 16)
            e.Graphics.ResetTransform()
        Next
    End Sub

    Private Sub SavePage(ByVal sender As Object, ByVal e As EventArgs)
        ' The page file is rewritten in full. Each object gets its marker line followed by its
        ' Save data, which is the layout the constructor reads back.
        Dim fio As New KernFileIO.KernFileIO(m_page, True)
        For Each obj As LMRSS.OBJRSS In m_objects
            fio.WriteString(obj.SetPageMarkerTag())
            obj.Save(fio)
        Next
        fio.Close()
    End Sub

    Private Sub Duplicate(ByVal sender As Object, ByVal e As EventArgs)
        ' NewObject runs first, so the copy gets its own RSSn name and default size before
        ' CopyFrom takes the rest from the current object. The copy then becomes current.
        Dim copy As LMRSS.OBJRSS = NewObject()
        copy.CopyFrom(m_current)
        ShowObject(copy)
    End Sub

    ' index.html in the web folder; with Frame checked, each object is published in a frame.
    Private Sub Publish(ByVal sender As Object, ByVal e As EventArgs)
        ' index.html is overwritten in four passes in a fixed order: head output per object, a
        ' style block, a body with layout per object, then a script with one entry per object.
        Dim fio As New KernFileIO.KernFileIO(m_kernel.WebPath & "index.html", True)
        fio.WriteString("<html><head>")
        For i As Integer = 0 To m_objects.Count - 1
            ' The same file is passed as both the page writer and the script writer, so any script
            ' output lands in the head.
            m_objects(i).ExportDHTMLOtherScriptPre(fio, i, fio)
        Next
        fio.WriteString("<style>")
        For i As Integer = 0 To m_objects.Count - 1
            Dim objet As LMHypKernelWrp10.CLMObject = m_objects(i).m_objectwrp
            ' For i = 1, named RSS2 and 28 by 28, the object rule is "#RSS2
            ' {position:absolute;left:70px;top:20px;width:28px;height:28px;z-index:1;}". The frame
            ' rule is "" unless Frame is checked.
            m_objects(i).ExportCSSObject(fio, "#" & objet.objectname & " {position:absolute;left:" & X(i) & "px;top:20px;width:" & objet.w & "px;height:" & objet.h & "px;z-index:" & i & ";}",
                If(m_frame.Checked, "#" & objet.objectname & "Frame {border:2px solid gray;}", ""), objet.objectname, i, True, X(i), 20, objet.w, objet.h)
        Next
        fio.WriteString("</style></head><body>")
        For Each obj As LMRSS.OBJRSS In m_objects
            ' When Frame is checked, the wrapping div's id is the object name followed by "Frame",
            ' which matches the frame rule written in the style block. The tab argument is a
            ' literal, so any value written back is lost.
            obj.ExportHTMLLayoutObjectPre(fio, If(m_frame.Checked, "<div id='" & obj.ObjectName & "Frame'>", ""), If(m_frame.Checked, "</div>", ""), "", obj.ObjectName, 0)
        Next
        ' LMObjects and objindex must be declared before the entries that ExportToDHTML appends.
        ' LMDiv just returns its arguments.
        fio.WriteString("<script>var LMObjects = [], objindex = 0; function LMDiv() { return arguments; }")
        For i As Integer = 0 To m_objects.Count - 1
            Dim objet As LMHypKernelWrp10.CLMObject = m_objects(i).m_objectwrp
            ' The base parameters start with the quoted name, left, top, width, height and
            ' z-index, followed by fixed values.
            m_objects(i).ExportToDHTML(fio, objet.objectname, "'" & objet.objectname & "'," & X(i) & ",20," & objet.w & "," & objet.h & "," & i & ",1,0,0,0,0")
        Next
        fio.WriteString("</script></body></html>")
        fio.Close()
    End Sub
End Class
