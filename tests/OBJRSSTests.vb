Imports System.ComponentModel

' The jobs of shared/JOBS.md, through OBJRSS joined with the stand-ins as the example host joins it.
Public Class OBJRSSTests
    Private Shared Function NewWeb() As String
        ' The folder path ends in a separator, in the same form that HostForm gives WebPath. That
        ' lets FileToRelatifPathWeb strip it and leave names such as "news_rss.xml".
        Dim web As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString()) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(web)
        Return web
    End Function

    Private Shared Function NewRSS(ByVal name As String, Optional ByVal web As String = "") As LMRSS.OBJRSS
        ' Each call builds its own kernel. An empty web folder means no folder prefix is stripped.
        Dim objet As New LMHypKernelWrp10.CLMObject(New LMHypKernelWrp10.CLMKernel With {.WebPath = web}) With {.objectname = "RSS1", .dllname = "LMRSS"}
        ' The feed name is set before Init, so Init already sees it.
        Dim rss As New LMRSS.OBJRSS With {.m_RSSName = name}
        rss.GetDefaultWH(objet.w, objet.h)
        rss.Init(objet)
        Return rss
    End Function

    ' What write puts into a new file, its lines joined.
    Private Shared Function Export(ByVal write As Action(Of KernFileIO.KernFileIO), Optional ByVal path As String = Nothing) As String
        ' A path can be passed in so the save and load test can read the same file back.
        path = If(path, IO.Path.GetTempFileName())
        Dim fio As New KernFileIO.KernFileIO(path, True)
        write(fio)
        fio.Close()
        ' Line breaks are removed, so WriteString("a") followed by WriteString("b") compares as
        ' "ab".
        Return IO.File.ReadAllText(path).Replace(Environment.NewLine, "")
    End Function

    <Fact>
    Public Sub InitLoadsIconsWithTransparentThumbnail()
        Dim rss As LMRSS.OBJRSS = NewRSS("")
        Assert.Equal(16, rss.m_bmpDraw.Width)
        ' MakeTransparent gives the thumbnail an alpha channel.
        Assert.Equal(Imaging.PixelFormat.Format32bppArgb, rss.m_bmpThumbnail.PixelFormat)
        Assert.True(rss.IsVirtual)
        ' 28 is the width that GetDefaultWH gives.
        Assert.Equal(28, rss.m_objectwrp.w)
    End Sub

    <Fact>
    Public Sub TabElementIsSharedAndEditsTheBoundObject()
        ' Both objects share dllname "LMRSS" and so share one tab element.
        Dim first As LMRSS.OBJRSS = NewRSS("first"), second As LMRSS.OBJRSS = NewRSS("second")
        Dim page As New TabPage()
        first.ShowTabElement(page)
        ' The shared element is the page's first control, and its single TextBox is the name
        ' field.
        Dim box As TextBox = page.Controls(0).Controls.OfType(Of TextBox)().Single()
        box.Text = "news"
        Assert.Equal("news", first.GetInfo())
        ' Showing the second object rebinds the same element. The box then shows "second", and
        ' later edits change only the second object while the first keeps "news".
        second.ShowTabElement(New TabPage())
        Assert.Equal("second", box.Text)
        box.Text = "other"
        Assert.Equal("other news", second.m_RSSName & " " & first.m_RSSName)
    End Sub

    <Fact>
    Public Sub SaveThenLoadKeepsTheNameAndStoresEmptyAsNull()
        ' The empty name is checked as well as a real one: it is saved as "NULL" but must load
        ' back as "".
        For Each name As String In {"news", ""}
            Dim path As String = IO.Path.GetTempFileName()
            Dim rss As LMRSS.OBJRSS = NewRSS(name)
            ' The expected text is the marker line "RSS {" joined to the saved name.
            Assert.Equal("RSS {" & If(name = "", "NULL", name), Export(Sub(f)
                                                                        f.WriteString(rss.SetPageMarkerTag())
                                                                        rss.Save(f)
                                                                    End Sub, path))
            ' The object starts as "old", so the final assert proves that Load overwrote it.
            Dim loaded As LMRSS.OBJRSS = NewRSS("old")
            Dim fio As New KernFileIO.KernFileIO(path, False)
            ' The marker line is skipped here, just as the host's loop does before calling Load.
            fio.LoadStringW("")
            Assert.True(loaded.Load(fio))
            fio.Close()
            Assert.Equal(name, loaded.m_RSSName)
        Next
    End Sub

    <Fact>
    Public Sub DrawCentresTheIconOnTheObjectSize()
        Dim rss As LMRSS.OBJRSS = NewRSS("")
        Dim icon As Integer = rss.m_bmpDraw.GetPixel(0, 0).ToArgb()
        Dim bmp As New Bitmap(40, 40)
        Using g As Graphics = Graphics.FromImage(bmp)
            rss.Draw(g, 0, 0, 40, 40)
            ' Along the diagonal, the icon colour must cover pixels 6 to 21, with light gray just
            ' outside at 5 and 22.
            Assert.Equal({Color.LightGray.ToArgb(), icon, icon, Color.LightGray.ToArgb()}, {bmp.GetPixel(5, 5).ToArgb(), bmp.GetPixel(6, 6).ToArgb(), bmp.GetPixel(21, 21).ToArgb(), bmp.GetPixel(22, 22).ToArgb()})
            ' The thumbnail is drawn 2 by 2 at the origin over the same bitmap. Pixel 1 is icon
            ' colour, and pixel 3 still shows the light gray left by Draw.
            rss.DrawThumbnail(g, 2, 2)
        End Using
        Assert.Equal({icon, Color.LightGray.ToArgb()}, {bmp.GetPixel(1, 1).ToArgb(), bmp.GetPixel(3, 3).ToArgb()})
    End Sub

    <Fact>
    Public Sub HeadLinkTakesTheSiteAddressFromTheFeedFile()
        Dim web As String = NewWeb()
        Dim rss As LMRSS.OBJRSS = NewRSS("news", web)
        ' With no feed file present, href is only the feed file name relative to the web folder.
        Assert.Contains("href=""news_rss.xml""", Export(Sub(f) rss.ExportDHTMLOtherScriptPre(f, 0, f)))
        ' Once the feed file exists, the channel's link address is put in front of the file name.
        IO.File.WriteAllText(web & "news_rss.xml", "<rss><channel><title>t</title><link>http://localhost/site/</link></channel></rss>")
        Assert.Equal("<link rel=""alternate"" type=""application/rss+xml"" title=""news"" href=""http://localhost/site/news_rss.xml"">", Export(Sub(f) rss.ExportDHTMLOtherScriptPre(f, 0, f)))
    End Sub

    <Fact>
    Public Sub CSSPutsTheIconOnTheObjectOrOnTheInnerRule()
        Dim web As String = NewWeb()
        Dim rss As LMRSS.OBJRSS = NewRSS("news", web)
        Dim background As String = "background:url('lm_xml.png');background-repeat:no-repeat;}"
        ' With no frame rule, the background is placed inside the object rule in front of its
        ' closing brace, and the icon is copied into the web folder.
        Assert.Equal("#RSS1 {left:0;" & background, Export(Sub(f) rss.ExportCSSObject(f, "#RSS1 {left:0;}", "", "RSS1", 0, True, 0, 0, 28, 28)))
        Assert.True(IO.File.Exists(web & "lm_xml.png"))
        ' The icon is overwritten with "kept" to show that a second export does not replace an
        ' existing file.
        IO.File.WriteAllText(web & "lm_xml.png", "kept")
        ' With a frame rule present, the background moves to a new "#RSS1Inner" rule sized from
        ' the w and h arguments.
        Assert.Equal("#RSS1 {left:0;}.frame {}#RSS1Inner {width:28px;height:28px;" & background, Export(Sub(f) rss.ExportCSSObject(f, "#RSS1 {left:0;}", ".frame {}", "RSS1", 0, True, 0, 0, 28, 28)))
        Assert.Equal("kept", IO.File.ReadAllText(web & "lm_xml.png"))
    End Sub

    <Fact>
    Public Sub HTMLWrapsTheObjectInTheFeedAnchor()
        Dim rss As LMRSS.OBJRSS = NewRSS("news", NewWeb())
        Assert.Equal("<a href=""news_rss.xml""><div id='RSS1'></div></a>", Export(Sub(f) rss.ExportHTMLLayoutObjectPre(f, "", "", "", "RSS1", 0)))
        ' Only a non-empty frame start brings in the inner div. Both cases are wrapped in the feed
        ' anchor.
        Assert.Equal("<a href=""news_rss.xml""><div id='RSS1'>    <p>    <div id='RSS1Inner'></div>  </p></div></a>", Export(Sub(f) rss.ExportHTMLLayoutObjectPre(f, "<p>", "</p>", "", "RSS1", 0)))
    End Sub

    <Fact>
    Public Sub DHTMLKeepsTenFieldsAndAddsOne()
        Dim rss As LMRSS.OBJRSS = NewRSS("news")
        ' Of the twelve fields a to l, the first ten are kept, k and l are dropped, and 1 is
        ' appended.
        Assert.Equal("LMObjects[objindex++] = LMDiv(a,b,c,d,e,f,g,h,i,j,1);", Export(Sub(f) rss.ExportToDHTML(f, "RSS1", "a,b,c,d,e,f,g,h,i,j,k,l")))
    End Sub

    <Fact>
    Public Sub PropertyClassHidesTheBaseProperties()
        ' Only properties marked Browsable are listed, so none of the base class's properties may
        ' appear.
        Dim shown As PropertyDescriptorCollection = TypeDescriptor.GetProperties(NewRSS("").GetPropertyClass(), {BrowsableAttribute.Yes})
        Assert.Empty(From name In {"Maximize", "Width", "Height", "ToolTip", "RollOver", "Link", "Event_Action"} Where shown.Find(name, False) IsNot Nothing)
    End Sub

    <Fact>
    Public Sub TabsAndFlagsTellTheHostHowToShowTheObject()
        Dim rss As LMRSS.OBJRSS = NewRSS("news")
        ' Both tabs start hidden, so the assert proves that the Set calls make them visible.
        Dim options As New HostOptionsTab With {.Visible = False}, position As New HostPositionTab With {.Visible = False}
        rss.SetTabOptions(options)
        rss.SetTabPosition(position)
        Dim move As Boolean
        rss.GetAnchorFlags(move, False, False, False, False, False)
        Assert.True(options.Visible And position.Visible And move And rss.WantDefaultControlBarActions() And Not rss.WantDefaultMouseEvents())
        Assert.Equal("RSS1 RSS news", rss.ObjectName & " " & rss.GetPresetName() & " " & rss.GetInfo())
    End Sub

    <Fact>
    Public Sub CopyFromTakesTheFeedName()
        ' The copy starts with an empty name, so the assert can only pass if the name came from
        ' the source.
        Dim copy As LMRSS.OBJRSS = NewRSS("")
        copy.CopyFrom(NewRSS("news"))
        Assert.Equal("news", copy.m_RSSName)
    End Sub
End Class
