' Defines an RSS page object for a page editor and the property class behind it. The object stores
' a feed name, draws a placeholder icon in the editor, and during HTML export writes four pieces:
' a feed link tag, a CSS rule with the icon as background, an anchor around the object's div, and
' a script call that creates that div. Init must run before the other members, because they rely
' on the kernel, wrapper, property class and bitmaps it sets up. RSSPropertyClass reads the site
' link from an existing feed XML file and hides inherited properties from the property grid.
Imports LMWebCreatorKernelRes10


Public Class OBJRSS
    Inherits KernelManageObject.CLMManageObject

    Private m_kernel As LMHypKernelWrp10.CLMKernel

    Public m_netcomclass As RSSPropertyClass

    ''' <summary>
    ''' Feed name, where empty means none. The export file is this name plus "_rss.xml" under the
    ''' kernel's web path.
    ''' </summary>
    Public m_RSSName As String = ""


    Public m_bmpDraw As Bitmap
    Public m_bmpThumbnail As Bitmap

    ''' <summary>
    ''' Reads resources named "LMRSS.strings" from this assembly; Init loads both bitmaps from it.
    ''' </summary>
    Private m_ResMan As System.Resources.ResourceManager = New System.Resources.ResourceManager("LMRSS.strings", Me.GetType.Assembly)

    Public Overrides Sub Init(ByVal objet As Object)

        ' This must be set first, because m_objectwrp casts this field and GetKernel on the next
        ' line goes through it.
        m_privateobjectwrp = objet
        m_objectwrp.GetKernel(m_kernel)

        ' Created after the wrapper is set, because the constructor hands m_objectwrp to
        ' SetObjectBase.
        m_netcomclass = New RSSPropertyClass(m_objectwrp, Me)

        m_bmpDraw = m_ResMan.GetObject("ImageDraw")
        m_bmpThumbnail = m_ResMan.GetObject("ImageThumbnail")
        ' Magenta pixels in the thumbnail become transparent.
        m_bmpThumbnail.MakeTransparent(Color.Magenta)
        Me.IsVirtual = True

    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Before Init the wrapper is Nothing, so the name is "".
            If (Me.m_objectwrp Is Nothing) Then
                Return ""
            End If
            Return Me.m_objectwrp.objectname
        End Get
    End Property

    Public ReadOnly Property m_objectwrp As LMHypKernelWrp10.CLMObject
        Get
            Return CType(m_privateobjectwrp, LMHypKernelWrp10.CLMObject)
        End Get
    End Property

    Public Overrides Function Load(ByVal fio As KernFileIO.KernFileIO) As Boolean

        Try
            ' Reads the single string that Save writes. Any exception makes Load return False.
            fio.LoadStringW(m_RSSName)

            If (m_RSSName = "NULL") Then _
                m_RSSName = ""


        Catch
            Return False
        End Try

        Return True
    End Function

    Public Overrides Function SetPageMarkerTag() As String
        Return "RSS {"
    End Function

    Public Overrides Function Save(ByVal fio As KernFileIO.KernFileIO) As Boolean

        Dim tmpstr As String = m_RSSName

        ' An empty name is stored as the marker "NULL" and Load turns it back into "". A name that
        ' really is "NULL" therefore reloads as empty.
        If (tmpstr = "") Then tmpstr = "NULL"

        fio.WriteString(tmpstr)

        Return True
    End Function

    Public Overrides Sub Draw(ByVal graf As Graphics, ByVal xi As Integer, ByVal yi As Integer, ByVal wi As Integer, ByVal hi As Integer)

        graf.FillRectangle(System.Drawing.Brushes.LightGray, xi, yi, wi, hi)

        ' Centers the bitmap within the object's own size, not within wi/hi. For example, an
        ' object 28 wide and a bitmap 15 wide give (28-15)/2+0.5 = 7.0, so the offset is 7.
        Dim Dockx As Integer = CInt((m_objectwrp.w - m_bmpDraw.Width) / 2 + 0.5)
        Dim Docky As Integer = CInt((m_objectwrp.h - m_bmpDraw.Height) / 2 + 0.5)

        graf.DrawImage(m_bmpDraw, xi + Dockx, yi + Docky)


    End Sub

    Public Overrides Sub DrawThumbnail(ByVal graf As Graphics, ByVal wi As Integer, ByVal hi As Integer)
        graf.DrawImage(m_bmpThumbnail, 0, 0, wi, hi)
    End Sub

    Public Overrides Function ExportDHTMLOtherScriptPre(ByVal fio As KernFileIO.KernFileIO, ByVal zindex As Integer, ByVal fiojs As KernFileIO.KernFileIO) As Boolean

        Dim xmlfilenamerel, sitename As String

        ' The file name pattern must match the one in ExportHTMLLayoutObjectPre, so the head link
        ' and the anchor point to the same feed.
        Dim xmlfilename As String = m_kernel.WebPath & m_RSSName & "_rss.xml"

        sitename = ""

        ' If the file is missing or unreadable, sitename stays "" and the href is just the bare
        ' file name.
        Me.m_netcomclass.GetSiteName(xmlfilename, sitename)

        ' The channel link text is prefixed as it is, with no separator added between it and the
        ' file name.
        xmlfilenamerel = sitename & m_RSSName & "_rss.xml"

        fio.WriteString("<link rel=""alternate"" type=""application/rss+xml"" title=""" & m_RSSName & """ href=""" & xmlfilenamerel & """>")

        Return True
    End Function

    Public Overrides Function ExportCSSObject(ByVal fio As KernFileIO.KernFileIO, ByVal strCSSObj As String, ByVal strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean

        Dim picpath As String

        picpath = m_kernel.WebPath & "lm_xml.png"

        ' The icon is written to the web folder only when it is not already there. Save errors are
        ' swallowed so the export goes on.
        If (IO.File.Exists(picpath) = False) Then

            Try

                m_bmpDraw.Save(picpath)

            Catch ex As Exception

            End Try

        End If

        picpath = m_kernel.FileToRelatifPathWeb(picpath)

        ' With no frame, the background is added to the object's own rule by replacing each "}" in
        ' strCSSObj. With a frame, a separate w by h rule targets the inner div that
        ' ExportHTMLLayoutObjectPre emits.
        If (strCSSFrame.Length = 0) Then
            strCSSObj = strCSSObj.Replace("}", "background:url('" & picpath & "');background-repeat:no-repeat;}")
            MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
        Else
            MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)
            fio.WriteString("#" & userid & "Inner {" & "width:" & w & "px;height:" & h & "px;background:url('" & picpath & "');background-repeat:no-repeat;}")
        End If

        Return True

    End Function

    Public Overrides Function ExportHTMLLayoutObjectPre(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameStart As String, ByVal strFrameEnd As String, ByVal alt As String, ByVal userid As String, ByRef tab As Integer) As Boolean

        Dim xmlfilenamerel As String


        Dim xmlfilename As String = m_kernel.WebPath & m_RSSName & "_rss.xml"

        xmlfilenamerel = m_kernel.FileToRelatifPathWeb(xmlfilename)

        ' The anchor wraps the whole div so that clicking the icon opens the feed file.
        fio.WriteString("<a href=""" & xmlfilenamerel & """>")

        If (strFrameStart.Length > 0) Then
            ' The frame markup surrounds an "Inner" div, whose id matches the CSS rule written in
            ' ExportCSSObject.
            fio.WriteString("<div id='" & userid & "'>")
            fio.WriteString("    " & strFrameStart)
            fio.WriteString("    <div id='" & userid & "Inner'></div>")
            fio.WriteString("  " & strFrameEnd)
            fio.WriteString("</div>")
        Else

            fio.WriteString("<div id='" & userid & "'></div>")

        End If

        fio.WriteString("</a>")

        Return True
    End Function

    Public Overrides Function ExportToDHTML(ByVal fio As KernFileIO.KernFileIO, ByVal userid As String, ByVal strBaseParam As String) As Boolean

        ' Keeps the first ten comma-separated base parameters and appends ",1". strBaseParam must
        ' hold at least ten fields, or indexing throws.
        Dim tabstr As String() = LMSplitString(strBaseParam, ",")

        Dim params As String = tabstr(0) & "," & tabstr(1) & "," & tabstr(2) & "," & tabstr(3) & "," & tabstr(4) & "," & tabstr(5) & "," & tabstr(6) & "," & tabstr(7) & "," & tabstr(8) & "," & tabstr(9) & ",1"

        fio.WriteString("LMObjects[objindex++] = LMDiv(" & params & ");")

        Return True
    End Function

    Public Overrides Function GetPresetName() As String
        Return "RSS"
    End Function

    Public Overrides Function GetPropertyClass() As Object
        Return Me.m_netcomclass
    End Function

    Public Overrides Function GetInfo() As String
        Return Me.m_RSSName
    End Function

    Public Overrides Sub ShowTabElement(ByVal tab As System.Windows.Forms.TabPage)
        Dim tabelem As TabRSSElement

        ' One tab element is cached per dllname. A cached element is Reset to this object instead
        ' of being rebuilt.
        If (Not m_tabelems.ContainsKey(Me.m_objectwrp.dllname)) Then

            tabelem = New TabRSSElement(Me, Me.m_objectwrp)
            tabelem.BackColor = Color.FromKnownColor(KnownColor.Control)
            tabelem.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            tabelem.Init()
            m_tabelems.Add(Me.m_objectwrp.dllname, tabelem)

        Else
            tabelem = m_tabelems(Me.m_objectwrp.dllname)
            tabelem.Reset(Me, Me.m_objectwrp)
        End If

        tab.Controls.Add(tabelem)
    End Sub

    Public Overrides Sub SetTabOptions(ByVal tab As Object)
        ' The tab is late-bound, so Init and Visible are resolved at run time.
        tab.Init(m_objectwrp, "RSS")
        tab.Visible = True
    End Sub

    Public Overrides Sub CopyFrom(ByVal obj As KernelManageObject.CLMManageObject)
        ' Only the feed name is copied. The cast throws if obj is not an OBJRSS.
        Dim objrss As OBJRSS = CType(obj, OBJRSS)

        Me.m_RSSName = objrss.m_RSSName
    End Sub

    Public Overrides Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        w = 28
        h = 28
    End Sub

    Public Overrides Function WantDefaultMouseEvents() As Boolean
        Return False
    End Function

    Public Overrides Function WantDefaultControlBarActions() As Boolean
        Return True
    End Function

    Public Overrides Sub GetAnchorFlags(ByRef bMove As Boolean, ByRef bForceProportional As Boolean, ByRef bLeft As Boolean, ByRef bTop As Boolean, ByRef bRight As Boolean, ByRef bBottom As Boolean)

        ' The object can be moved, but it is neither anchored to any edge nor forced to scale
        ' proportionally.
        bMove = True
        bForceProportional = False
        bLeft = False
        bTop = False
        bRight = False
        bBottom = False

    End Sub

    Public Overrides Sub SetTabPosition(ByVal tab As Object)
        tab.InitTP(m_objectwrp, False, False, False, False, False, False, False, False, True)
        tab.Visible = True
    End Sub

End Class

Public Class RSSPropertyClass
    Inherits ClassBasePropertiesObject

    Private m_rss As OBJRSS = Nothing

    Public Sub New(ByVal objet As LMHypKernelWrp10.CLMObject, ByVal manobjet As KernelManageObject.CLMManageObject)
        SetObjectBase(objet)
        ' Keeps a typed back-reference to the owning RSS object.
        m_rss = CType(manobjet, OBJRSS)
    End Sub

    ''' <summary>
    ''' Sets sitename to the text of the "link" child of the first "channel" element, or leaves it
    ''' "" on any failure.
    ''' </summary>
    Public Sub GetSiteName(ByVal xmlfilename As String, ByRef sitename As String)


        sitename = ""

        Dim di As System.IO.FileInfo
        Dim itemNodes As System.Xml.XmlNodeList
        Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        ' With no resolver, loading does not fetch external resources such as DTDs.
        xmlDoc.XmlResolver = Nothing

        Try

            ' The FileInfo constructor throws on a malformed path, and the early exit leaves
            ' sitename "".
            di = New IO.FileInfo(xmlfilename)

        Catch ex As Exception

            Exit Sub

        End Try

        Try

            If (IO.File.Exists(xmlfilename)) Then
                xmlDoc.Load(xmlfilename)
                itemNodes = xmlDoc.GetElementsByTagName("channel")
                ' If there is no channel or link element, this throws a NullReferenceException
                ' that is caught below, and sitename keeps "".
                sitename = itemNodes.Item(0).SelectSingleNode("link").InnerText

            End If


        Catch ex As Exception


            ' Load and lookup errors are shown to the user in a message box instead of being
            ' passed to the caller.
            MsgBox(ex.ToString)

        End Try

        itemNodes = Nothing
        xmlDoc = Nothing

    End Sub

    ''' <summary>
    ''' Each Overloads property shadows a base member and is marked not browsable, so the property
    ''' grid hides it. Maximize, Width, Height, ToolTip and RollOver still return the base value.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property Maximize As Boolean
        Get
            Return MyBase.Maximize
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property Width As Integer
        Get
            Return MyBase.Width
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property Height As Integer
        Get
            Return MyBase.Height
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property ToolTip As String
        Get
            Return MyBase.ToolTip
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property RollOver As String
        Get
            Return MyBase.RollOver
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property Link As CLink
        Get
            ' Link and Event_Action return Nothing and "" instead of the base values.
            Return Nothing
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Overloads ReadOnly Property Event_Action As String
        Get
            Return ""
        End Get
    End Property

End Class
