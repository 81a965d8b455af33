' Places a Facebook like button, recommend button, like box or comment box on a page built in the
' host editor. Every user setting lives in the m_content JSON object: Init fills in defaults, the
' ChangeType and Change functions edit it, Save and Load store it as one JSON string, and CopyFrom
' clones it. UpdateBmp picks a preview bitmap from embedded resources based on those settings and
' sizes the host object to fit it, and Draw paints that preview in the editor. On export,
' ExportCSSObject writes the container styles and a background PNG, and ExportHTMLLayoutObjectPre
' writes the plugin iframe or comment div. ExportToDHTML then writes jQuery code that fills in the
' target address at load time and injects the Facebook SDK once per page.
Imports System.IO
Imports KernelManageObject
Imports KernFileIO
Imports LitJSON

''' <summary>
''' Overrides the CLMManageObject hooks the host calls; m_privateobjectwrp and m_tabelems come from
''' that base class.
''' </summary>
Public Class OBJFacebook
    Inherits CLMManageObject

    ''' <summary>
    ''' Preview image for the current type and options, chosen by UpdateBmp and painted by Draw; its
    ''' size also sets m_width and m_height.
    ''' </summary>
    Public m_bmpDraw As Bitmap
    ''' <summary>
    ''' Fixed thumbnail from resources, with magenta made transparent in Init.
    ''' </summary>
    Public m_bmpThumbnail As Bitmap
    Public likeButton As Boolean
    Public likeBox As Boolean
    Public commentBox As Boolean

    ''' <summary>
    ''' These strings are written into the saved JSON under "type" and compared verbatim by the
    ''' Is...Type functions. Each type has its own value.
    ''' </summary>
    Public Const FacebookLikeButtonType As String = "likebutton"
    Public Const FacebookRecommendButtonType As String = "recommendbutton"
    Public Const FacebookLikeBoxType As String = "likebox"
    Public Const FacebookCommentBoxType As String = "commentbox"

    ''' <summary>
    ''' Layout values passed verbatim as the layout= parameter of the plugin URL and appended to
    ''' preview image names by GetImageName.
    ''' </summary>
    Public Const FacebookLikeButtonTypeStandard As String = "standard"
    Public Const FacebookLikeButtonTypeBoxCount As String = "box_count"
    Public Const FacebookLikeButtonTypeButtonCount As String = "button_count"
    Public Const FacebookLikeButtonTypeButton As String = "button"

    ''' <summary>
    ''' Holds all persisted settings, keyed by strings such as "type", "likethispage" and
    ''' "commentnumber"; flags are stored as the strings "1" and "0", and every export compares
    ''' against those strings.
    ''' </summary>
    Public m_content As JsonData

    Public m_isGroup As Boolean
    ''' <summary>
    ''' Read by index: 1 is the background palette color, 2 the border color, 3 the border width in
    ''' pixels as text, 4 the second gradient color and 5 the gradient style number passed to
    ''' GetBrush.
    ''' </summary>
    Public m_displayBox() As String
    ''' <summary>
    ''' Preview size in pixels set by UpdateBmp; ExportDrawToFile sizes its PNG from these values.
    ''' </summary>
    Public m_height As Integer
    Public m_width As Integer
    Public m_border As Integer
    Public m_padding As Integer
    ''' <summary>
    ''' ExportDrawToFile writes an image only when this list has entries.
    ''' </summary>
    Public m_socorder As ArrayList
    Public m_orientation As Boolean

    ''' <summary>
    ''' Host kernel fetched in Init; it supplies the UI language, palette colors, page lookup and
    ''' export paths.
    ''' </summary>
    Private m_kernel As LMHypKernelWrp10.CLMKernel
    Public m_propertyclass As SocialPropertyClass
    Public m_socialobj As String = ""

    ''' <summary>
    ''' Source of the preview bitmaps, thumbnail and localized names, read from this assembly.
    ''' </summary>
    Public m_ResMan As New System.Resources.ResourceManager("LMFacebook.strings", Me.GetType().Assembly)

    ''' <summary>
    ''' Order matters here: m_content must exist before ChangeTypeToLikeButton writes "type", and
    ''' the share and layout keys must be set before UpdateBmp, because GetImageName reads them.
    ''' </summary>
    Public Overrides Sub Init(objet As Object)
        m_privateobjectwrp = objet
        m_objectwrp.GetKernel(m_kernel)
        m_propertyclass = New SocialPropertyClass(m_objectwrp, Me)
        ' The border width at index 3 starts as "0", so the first UpdateBmp adds no border to the
        ' size.
        m_displayBox = {"False", "GlobalColor1:80", "GlobalColor2", "0", "GlobalColor1:80", "0"}
        m_socorder = New ArrayList
        m_orientation = True
        m_isGroup = False

        m_bmpThumbnail = m_ResMan.GetObject("ImageThumbnail")
        m_bmpThumbnail.MakeTransparent(Color.Magenta)
        m_content = New JsonData
        ChangeTypeToLikeButton()
        m_content("likethispage") = "1"
        m_content("likebuttontype") = FacebookLikeButtonTypeStandard
        m_content("likebuttonshare") = "1"
        m_content("likethisurl") = "http://www.sitebuilder.example"
        m_content("recommendthispage") = "1"
        m_content("recommendthisurl") = "http://www.sitebuilder.example"
        m_content("recommendbuttontype") = FacebookLikeButtonTypeStandard
        m_content("recommendbuttonshare") = "1"
        m_content("recommendbuttonfriendface") = "0"
        m_content("commentthisurl") = "http://www.sitebuilder.example"
        m_content("commentthispage") = "1"
        m_content("commentnumber") = "5"
        UpdateBmp()

        ' Full width is switched on after UpdateBmp, so the first sizing uses the fixed-size
        ' branch; later UpdateBmp calls keep the host width and derive only the height.
        If m_kernel.isjQueryMobileVersion Then

            m_objectwrp.IsFullWidth = True
        End If

    End Sub

    ''' <summary>
    ''' The object can be moved and stays anchored to all four edges without forced proportional
    ''' resizing.
    ''' </summary>
    Public Overrides Sub GetAnchorFlags(ByRef bMove As Boolean, ByRef bForceProportional As Boolean, ByRef bLeft As Boolean, ByRef bTop As Boolean, ByRef bRight As Boolean, ByRef bBottom As Boolean)
        Dim bpos As Boolean
        bpos = True
        bMove = True
        bForceProportional = False
        bLeft = bpos
        bTop = bpos
        bRight = bpos
        bBottom = bpos
    End Sub
    Overrides ReadOnly Property ObjectName() As String
        Get
            If m_objectwrp Is Nothing Then Return ""
            Return m_objectwrp.objectname
        End Get
    End Property
    ''' <summary>
    ''' Typed view of the base class's stored wrapper object.
    ''' </summary>
    ReadOnly Property m_objectwrp() As LMHypKernelWrp10.CLMObject
        Get
            Return m_privateobjectwrp
        End Get
    End Property

    ''' <summary>
    ''' Builds the preview resource name from the type, share flag, layout and UI language. A like
    ''' button with share "1", layout "button_count" and language "fr-FR" gives
    ''' "facebook_like_share_button_count_fr", and an English comment box gives "facebook_comment".
    ''' A like box adds nothing, so its name is just "facebook".
    ''' </summary>
    Function GetImageName() As String
        Dim imageName As String = "facebook"

        If IsLikeButtonType() Then
            imageName += "_like"
        End If

        If IsRecommendButtonType() Then
            imageName += "_recommend"
        End If

        If IsCommentBoxType() Then
            imageName += "_comment"

        End If

        ' And evaluates both sides, so likebuttonshare and recommendbuttonshare are read for every
        ' type; these keys must exist in m_content whatever the type is.
        If IsLikeButtonType() And m_content("likebuttonshare").ToString = "1" Then
            imageName += "_share"
        End If

        If IsRecommendButtonType() And m_content("recommendbuttonshare").ToString = "1" Then
            imageName += "_share"
        End If

        If IsLikeButtonType() Then
            imageName += "_" & m_content("likebuttontype").ToString
        End If

        If IsRecommendButtonType() Then
            imageName += "_" & m_content("recommendbuttontype").ToString
        End If

        Dim lang As String
        m_kernel.GetAppliactionLanguage(lang)
        ' Only the part before the first hyphen is kept and lowercased, so "fr-CA" and "fr-FR"
        ' both become "fr". Only French gets its own images; every other language uses the name
        ' without a language suffix.
        If lang.Contains("-") Then
            Dim slang() As String = Split(lang, "-")
            lang = slang(0).ToLower

        End If

        If lang = "fr" Then
            imageName += "_" & lang
        End If

        Return imageName
    End Function

    ''' <summary>
    ''' Reads the single string written by Save and parses it as JSON. If reading or parsing throws,
    ''' m_content keeps its previous contents and False is returned without refreshing the preview.
    ''' </summary>
    Public Overrides Function Load(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Dim s As String = ""

        Try

            fio.LoadStringW(s)
            m_content = JsonMapper.ToObject(s)
        Catch
            Return False
        End Try

        UpdateBmp()
        Return True
    End Function
    Public Overrides Function SetPageMarkerTag() As String
        Return "FACEBOOK {"
    End Function
    ''' <summary>
    ''' Only m_content is written, so display-box settings and sizes come from Init defaults or are
    ''' recomputed by UpdateBmp after Load.
    ''' </summary>
    Public Overrides Function Save(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Dim s As String = JsonMapper.ToJson(m_content)
        fio.WriteString(s)
        Return True
    End Function
    ''' <summary>
    ''' Chooses the preview bitmap, then resizes the host object to fit it plus border and padding
    ''' on both sides.
    ''' </summary>
    Public Sub UpdateBmp()
        Dim bmpTemp As Bitmap
        Try

            Dim imagename As String = GetImageName()
            bmpTemp = m_ResMan.GetObject(imagename)
            ' GetObject returns Nothing for a name with no resource, which happens for any
            ' combination without its own picture; the generic "ImageDraw" is used in that case.
            If (IsNothing(bmpTemp)) Then

                m_bmpDraw = m_ResMan.GetObject("ImageDraw")
            Else
                m_bmpDraw = bmpTemp
            End If

        Catch ex As Exception
            m_bmpDraw = m_ResMan.GetObject("ImageDraw")
        End Try

        Try
            ' m_displayBox(3) is text converted implicitly; if this conversion or any later step
            ' throws, the empty catch leaves the remaining sizes as they were.
            m_border = m_displayBox(3)
            m_width = m_bmpDraw.Width
            m_height = m_bmpDraw.Height

            If IsCommentBoxType() Then
                ' Comment boxes are made 100 pixels wider than their preview image, and Draw
                ' stretches the image to fill the area.
                m_width = m_bmpDraw.Width + 100

            End If
            If m_objectwrp.IsFullWidth = False Then
                ' Fixed-size example: a 90x20 preview with border 2 and padding 0 gives w 94 and h
                ' 24.
                m_objectwrp.w = m_width + m_border * 2 + m_padding * 2
                m_objectwrp.h = m_height + m_border * 2 + m_padding * 2
            Else
                ' Keeps the host width and scales the height to the preview's aspect ratio. With w
                ' 400 and a 90x20 preview with no border or padding, h = 400*20/90, about 88.9,
                ' which is converted to an integer on assignment.
                m_objectwrp.h = m_objectwrp.w * (m_height + m_border * 2 + m_padding * 2) / (m_width + m_border * 2 + m_padding * 2)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A half-transparent white wash marks the area. Buttons keep their natural preview size at the
    ''' top-left corner, while the comment box image is stretched to the whole rectangle.
    ''' </summary>
    Public Overrides Sub Draw(graf As System.Drawing.Graphics, xi As Integer, yi As Integer, wi As Integer, hi As Integer)

        Using wash As New SolidBrush(Color.FromArgb(150, Color.White))
            graf.FillRectangle(wash, xi, yi, wi, hi)
        End Using

        If Not IsCommentBoxType() Then
            graf.DrawImage(m_bmpDraw, xi, yi)
        Else
            graf.DrawImage(m_bmpDraw, xi, yi, wi, hi)
        End If

    End Sub
    ''' <summary>
    ''' The thumbnail is stretched to whatever size the host asks for.
    ''' </summary>
    Public Overrides Sub DrawThumbnail(graf As System.Drawing.Graphics, wi As Integer, hi As Integer)
        graf.DrawImage(m_bmpThumbnail, 0, 0, wi, hi)
    End Sub

    Public Overrides Sub ReGenerate()

    End Sub

    ''' <summary>
    ''' Writes the base CSS first. Then it writes the container rule with a background PNG, 10px
    ''' padding, the host size and an optional border, followed by rules that make the plugin iframe
    ''' and comment container fill the container.
    ''' </summary>
    Public Overrides Function ExportCSSObject(fio As KernFileIO.KernFileIO, strCSSObj As String, strCSSFrame As String, userid As String, zindex As Integer, visible As Boolean, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean

        Dim ambience As Double
        Dim opaque As Integer
        Dim zRed As Integer
        Dim zBlue As Integer
        Dim zGreen As Integer
        Dim strCSSBorder As String = ""
        Dim strCSSBack As String = "background:blue;"

        ' A border is written only for a width above zero, and its color comes from palette entry
        ' m_displayBox(2).
        If CInt(m_displayBox(3)) > 0 Then
            m_kernel.FindColorInPalette(m_displayBox(2), ambience, zRed, zGreen, zBlue, opaque, -1)
            strCSSBorder = "border:solid " & m_displayBox(3) & "px; border-color:rgb( " & zRed & "," & zGreen & "," & zBlue & ") ;"
        End If

        ' Renders the background PNG for palette color m_displayBox(1), which is then referenced
        ' by its web-relative path.
        Dim localpathimg As String = Export2DImageToFile(m_displayBox(1))

        m_kernel.FindColorInPalette(m_displayBox(1), ambience, zRed, zGreen, zBlue, opaque, -1)
        strCSSBack = "background:url( " & m_kernel.FileToRelatifPathWeb(localpathimg) & ");" _
         & "background-repeat:no-repeat;"

        MyBase.ExportCSSObject(fio, strCSSObj, strCSSFrame, userid, zindex, visible, x, y, w, h)

        fio.WriteString("#" + userid + " { " + strCSSBack + " padding: 10px; width: " + m_objectwrp.w.ToString() + "px; height:" + m_objectwrp.h.ToString + "px;" + strCSSBorder + "overflow: hidden; }" & vbCrLf)

        ' The !important flags make these sizes win over inline sizes on the plugin elements.
        fio.WriteString("#" + userid + " iframe { height: 100% !important; width: 100% !important; } " & vbCrLf)
        fio.WriteString("#" + userid + " > .fb-comments { height: 100% !important; width: 100% !important; } " & vbCrLf)
        fio.WriteString("#" + userid + " > .fb-comments > span { height: 100% !important; width: 100% !important; } " & vbCrLf)

        Return True
    End Function

    ''' <summary>
    ''' Writes a wrapper div with the userid as its id, holding the plugin markup for the current
    ''' type; a like box gets an empty wrapper.
    ''' </summary>
    Public Overrides Function ExportHTMLLayoutObjectPre(fio As KernFileIO.KernFileIO, strFrameStart As String, strFrameEnd As String, alt As String, userid As String, ByRef tab As Integer) As Boolean
        fio.WriteString("<div id='" & userid & "'>")
        Dim str As String = ""
        Dim clang As String = "en_US"
        Dim curpage As LMHypPageWRP10.CLMPage
        m_kernel.GetObjectFromName(m_kernel.GetPageObjectName, curpage)

        ' Maps the page's web language to a plugin locale; any other value keeps "en_US".
        If curpage.WebResLang = "fr" Then
            clang = "fr_FR"
        ElseIf curpage.WebResLang = "de" Then
            clang = "de_DE"
        ElseIf curpage.WebResLang = "es" Then
            clang = "es_ES"
        ElseIf curpage.WebResLang = "nl" Then
            clang = "nl_NL"
        End If

        If IsLikeButtonType() Then
            Dim url As String = m_content("likethisurl").ToString
            ' When the page itself is the target, href is left empty here, and ExportToDHTML fills
            ' it at load time by inserting the address after "href=".
            If (m_content("likethispage").ToString = "1") Then
                url = ""
            End If
            Dim strShareMode As String = "false"
            If (m_content("likebuttonshare").ToString = "1") Then
                strShareMode = "true"
            End If
            Dim modebutton As String = m_content("likebuttontype").ToString

            str += "<iframe src=""http://www.facebook.com/plugins/like.php?locale=" & clang & "&amp;href=" & url & "&amp;width&amp;layout=" & modebutton & "&amp;action=like&amp;show_faces=false&amp;share=" & strShareMode & """ scrolling=""no"" frameborder=""0"" style=""border:none; overflow:hidden; height:100%;"" allowTransparency=""true""></iframe>"
        ElseIf IsRecommendButtonType() Then
            Dim url As String = m_content("recommendthisurl").ToString
            If (m_content("recommendthispage").ToString = "1") Then
                url = ""
            End If
            Dim strShareMode As String = "false"

            If (m_content("recommendbuttonshare").ToString = "1") Then
                strShareMode = "true"
            End If
            Dim share_friends As String = "false"
            If (m_content("recommendbuttonfriendface").ToString = "1") Then
                share_friends = "true"
            End If
            Dim modebutton As String = m_content("recommendbuttontype").ToString

            ' The recommend button uses the same like.php plugin with action=recommend, and
            ' show_faces follows recommendbuttonfriendface.
            str += "<iframe src=""http://www.facebook.com/plugins/like.php?locale=" & clang & "&amp;href=" & url & "&amp;width&amp;layout=" & modebutton & "&amp;action=recommend&amp;show_faces=" & share_friends & "&amp;share=" & strShareMode & """ scrolling=""no"" frameborder=""0"" style=""border:none; overflow:hidden; height:100%;"" allowTransparency=""true""></iframe>"
        ElseIf IsCommentBoxType() Then
            Dim url As String = m_content("commentthisurl").ToString

            If (m_content("commentthispage").ToString = "1") Then
                url = ""
            End If

            ' data-width is the host width at export time, and data-numposts comes from
            ' commentnumber.
            str += "<div class=""fb-comments"" data-href=""" & url & """ data-width=""" & m_objectwrp.w.ToString & """ data-numposts=""" & m_content("commentnumber").ToString & """ data-colorscheme=""light""></div>"
        End If

        fio.WriteString(str)
        fio.WriteString("</div>")

        Return True
    End Function

    ''' <summary>
    ''' Writes jQuery ready handlers that put the target address into the markup from
    ''' ExportHTMLLayoutObjectPre, then a handler that loads the Facebook SDK.
    ''' </summary>
    Public Overrides Function ExportToDHTML(fio As KernFileIO.KernFileIO, userid As String, strBaseParam As String) As Boolean
        Dim dom As String = ""
        Dim clang As String = "en_US"
        Dim curpage As LMHypPageWRP10.CLMPage
        m_kernel.GetObjectFromName(m_kernel.GetPageObjectName, curpage)

        If curpage.WebResLang = "fr" Then
            clang = "fr_FR"
        ElseIf curpage.WebResLang = "de" Then
            clang = "de_DE"
        ElseIf curpage.WebResLang = "es" Then
            clang = "es_ES"
        ElseIf curpage.WebResLang = "nl" Then
            clang = "nl_NL"
        End If

        ' Fallback address, used when no custom address is given and when the page is opened from
        ' disk.
        Dim url As String = "http://www.sitebuilder.example"
        If IsLikeButtonType() Then
            ' A script is written only when the target is this page, or when a custom target was
            ' chosen but left empty. A non-empty custom URL is already in the iframe, so it needs
            ' no script. With likethispage "0" and an empty likethisurl, the default address is
            ' inserted.
            If (m_content("likethispage").ToString = "0" And m_content("likethisurl").ToString = "") Or m_content("likethispage").ToString = "1" Then
                dom += "$(document).ready(function(){"

                dom += "var url = '" & url & "';"
                If (m_content("likethispage").ToString = "1") Then
                    dom += "url = location.href;"

                End If

                ' Pages opened from disk have no web address, so under the file: protocol the
                ' default replaces location.href.
                dom += "if(location.protocol == ""file:"") url = '" & url & "';"

                ' replace with a string pattern changes only the first "href=", which is the one
                ' ExportHTMLLayoutObjectPre left empty after the locale.
                dom += "var src = $('#" & userid & " iframe').attr('src'); src = src.replace('href=', 'href='+url); $('#" & userid & " iframe').attr('src',src);"
                dom += "});"

            End If
        ElseIf IsRecommendButtonType() Then
            If (m_content("recommendthispage").ToString = "0" And m_content("recommendthisurl").ToString = "") Or m_content("recommendthispage").ToString = "1" Then
                dom += "$(document).ready(function(){"

                dom += "var url = '" & url & "';"
                If (m_content("recommendthispage").ToString = "1") Then
                    dom += "url = location.href;"

                End If

                dom += "if(location.protocol == ""file:"") url = '" & url & "';"

                dom += "var src = $('#" & userid & " iframe').attr('src'); src = src.replace('href=', 'href='+url); $('#" & userid & " iframe').attr('src',src);"
                dom += "});"
            End If
        ElseIf IsLikeBoxType() Then
        ElseIf IsCommentBoxType() Then
            If (m_content("commentthispage").ToString = "0" And m_content("commentthisurl").ToString = "") Or m_content("commentthispage").ToString = "1" Then
                dom += "$(document).ready(function(){"

                dom += "var url = '" & url & "';"
                If (m_content("commentthispage").ToString = "1") Then
                    dom += "url = location.href;"

                End If

                dom += "if(location.protocol == ""file:"") url = '" & url & "';"

                ' The comment box takes its address from the data-href attribute instead of an
                ' iframe src.
                dom += "$('#" & userid & " .fb-comments').attr('data-href', url)"
                dom += "});"
            End If
        End If

        ' The fb-root check makes the SDK loader run once per page even when several of these
        ' objects are exported. The locale chosen above sets the SDK language, and xfbml=1 makes
        ' the SDK render the fb-comments div.
        dom += "$(document).ready(function(){if($('#fb-root').size() == 0){$(document.body).prepend('<div id=""fb-root""></div><style type=""text/css"">.fb_hide_iframes iframe{left: 0px;}</style><script>(function(d, s, id) {  var js, fjs = d.getElementsByTagName(s)[0];  if (d.getElementById(id)) return;  js = d.createElement(s); js.id = id;  js.src = ""https://connect.facebook.net/" & clang & "/sdk.js#xfbml=1&version=v2.0"";  fjs.parentNode.insertBefore(js, fjs);}(document, ""script"", ""facebook-jssdk""));</script>');}});"

        fio.WriteString(dom)

        Return True

    End Function
    Public Overrides Function GetPresetName() As String
        Return m_ResMan.GetString("RES_ABRVNAME")
    End Function

    Public Overrides Function GetPropertyClass() As Object
        Return m_propertyclass
    End Function

    ''' <summary>
    ''' One TabFacebook panel is kept per dllname in m_tabelems and reused; on later calls, Reset
    ''' rebinds it to this object instead of building a new panel.
    ''' </summary>
    Public Overrides Sub ShowTabElement(tab As TabPage)
        Dim gfxui As TabFacebook
        If (m_tabelems.ContainsKey(m_objectwrp.dllname) = False) Then
            gfxui = New TabFacebook(Me, m_objectwrp)
            gfxui.BackColor = Color.FromKnownColor(KnownColor.Control)
            gfxui.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            gfxui.Init()
            m_tabelems.Add(m_objectwrp.dllname, gfxui)
        Else
            gfxui = CType(m_tabelems(m_objectwrp.dllname), TabFacebook)
            gfxui.Reset(Me, m_objectwrp)
        End If
        tab.Controls.Add(gfxui)
    End Sub

    ''' <summary>
    ''' Late-bound calls on the host's tab object, labelled with the localized short name.
    ''' </summary>
    Public Overrides Sub SetTabOptions(tab As Object)
        tab.Init(m_objectwrp, m_ResMan.GetString("RES_ABRVNAME"))
        tab.Visible = True
    End Sub
    Public Overrides Sub SetTabPosition(tab As Object)
        tab.InitTP(m_objectwrp, True, True, True, False, False, True, False, False, True)
        tab.Visible = True
    End Sub
    ''' <summary>
    ''' Serializing and re-parsing gives this object its own JsonData tree, so later edits to either
    ''' object leave the other unchanged. The argument must be an OBJFacebook, or the implicit cast
    ''' throws.
    ''' </summary>
    Public Overrides Sub CopyFrom(obj As CLMManageObject)
        Dim sob As OBJFacebook
        sob = obj
        m_content = JsonMapper.ToObject(JsonMapper.ToJson(sob.m_content))
        UpdateBmp()
    End Sub
    ''' <summary>
    ''' Paints the background fill into a PNG next to the page and returns its path. When m_socorder
    ''' is empty, nothing is drawn and strName is returned without having been assigned.
    ''' </summary>
    Function ExportDrawToFile(backtrans As Boolean, action As String) As String
        Dim suffix As String = "default"
        Dim col1 As Color = New Color
        Dim col2 As Color = New Color
        Dim br As Brush
        Dim strName As String

        If (m_socorder.Count = 0) Then
        Else

            ' The extra 20 pixels in each direction equal the 10px padding on both sides written
            ' by ExportCSSObject.
            Dim bm As Bitmap = New Bitmap(m_width + 20, m_height + 20, Imaging.PixelFormat.Format32bppArgb)
            strName = ExportCreateFilename(suffix)

            Dim g As Graphics = Graphics.FromImage(bm)

            Dim transColor As Integer
            Dim ambience As Double
            Dim opaque As Integer
            Dim zRed As Integer
            Dim zBlue As Integer
            Dim zGreen As Integer

            m_kernel.FindColorInPalette(m_displayBox(1), ambience, zRed, zGreen, zBlue, opaque, -1)
            ' ambience is scaled to an alpha byte; 0.5 gives 127.5, which CInt rounds to the even
            ' value 128.
            transColor = CInt(ambience * 255)

            col1 = Color.FromArgb(transColor, zRed, zGreen, zBlue)
            m_kernel.FindColorInPalette(m_displayBox(4), ambience, zRed, zGreen, zBlue, opaque, -1)
            transColor = CInt(ambience * 255)
            col2 = Color.FromArgb(transColor, zRed, zGreen, zBlue)
            ' The gradient style string is converted implicitly to the Integer that GetBrush
            ' expects.
            br = GetBrush(m_displayBox(5), col1, col2, 0, 0, m_width + 20, m_height + 20)
            g.FillRectangle(br, 0, 0, m_width + 20, m_height + 20)
            If (backtrans) Then
                g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            End If
            bm.Save(strName, Imaging.ImageFormat.Png)
            br.Dispose()
            g.Dispose()
            bm.Dispose()
        End If
        Return strName
    End Function


    ''' <summary>
    ''' Style 0 gives a solid brush, 1 a left-to-right gradient, 2 top-to-bottom, 3 top-left to
    ''' bottom-right, 4 bottom-left to top-right and 5 a radial gradient; any other value leaves
    ''' Brush1 as Nothing.
    ''' </summary>
    Private Function GetBrush(ByVal GradientStyle As Integer, ByVal col1 As Color, ByVal col2 As Color, ByVal frx As Integer, ByVal fry As Integer, ByVal frw As Integer, ByVal frh As Integer) As Brush
        Dim Brush1 As Brush = Nothing
        Dim p1 As New Point
        Dim p2 As New Point
        Dim pla As New PointF
        Dim Path As Drawing2D.GraphicsPath
        Dim rayon As Double
        Select Case (GradientStyle)
            Case 0
                Brush1 = New SolidBrush(col1)
            Case 1

                p1.X = frx
                p1.Y = fry
                p2.X = frx + frw
                p2.Y = fry
                Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(p1, p2, col1, col2)

                gradientBrush.GammaCorrection = True
                Brush1 = gradientBrush
            Case 2
                p2.X = frx
                p2.Y = fry
                p1.X = frx
                p1.Y = fry + frh
                Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(p2, p1, col1, col2)
                gradientBrush.GammaCorrection = True

                Brush1 = gradientBrush
            Case 3
                p2.X = frx
                p2.Y = fry
                p1.X = frx + frw
                p1.Y = fry + frh
                Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(p2, p1, col1, col2)
                gradientBrush.GammaCorrection = True

                Brush1 = gradientBrush
            Case 4
                p2.X = frx
                p2.Y = fry + frh
                p1.X = frx + frw
                p1.Y = fry
                Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(p2, p1, col1, col2)
                gradientBrush.GammaCorrection = True

                Brush1 = gradientBrush
            Case 5
                Path = New Drawing2D.GraphicsPath
                ' The radius is half the rectangle's diagonal, so the circle covers all corners.
                ' For 120x40 the radius is sqrt(3600+400), about 63.25; the 126x126 circle is then
                ' shifted by (60-63.25, 20-63.25) so it is centered on (60,20).
                rayon = System.Math.Sqrt(frw * frw / 4.0 + frh * frh / 4.0)
                Path.AddEllipse(New Rectangle(frx, fry, CInt(2 * rayon), CInt(2 * rayon)))
                Dim radialBrush As New Drawing2D.PathGradientBrush(Path)
                radialBrush.CenterColor = col1
                radialBrush.SurroundColors = New Color() {col2}
                pla = radialBrush.CenterPoint
                pla.X = CSng(frx + rayon)
                pla.Y = CSng(fry + rayon)
                radialBrush.CenterPoint = pla
                pla.X = CSng((frw / 2) - rayon)
                pla.Y = CSng((frh / 2) - rayon)
                radialBrush.TranslateTransform(pla.X, pla.Y)

                Brush1 = radialBrush

        End Select

        Return Brush1

    End Function
    ''' <summary>
    ''' Builds the PNG path in an images folder beside the current HTML page, creating that folder
    ''' if needed.
    ''' </summary>
    Function ExportCreateFilename(suffix As String) As String
        Dim pageHTML As FileInfo
        Dim pagepath As String = ""
        Dim strName As String

        m_kernel.GetCurrentHTMLName(pagepath)
        pageHTML = New FileInfo(pagepath)
        System.IO.Directory.CreateDirectory(pageHTML.DirectoryName & "\images")

        ' For page site\index.html, object fb1 and suffix "default", the result is
        ' site\images\index_fb1default.png.
        strName = pageHTML.DirectoryName & "\images\" & pageHTML.Name.Substring(0, pageHTML.Name.Length - pageHTML.Extension.Length) & "_" & m_objectwrp.objectname & suffix & ".png"
        Return strName
    End Function

    ''' <summary>
    ''' Looks up the palette color and flags it as transparent when its alpha is below 255, then
    ''' delegates to ExportDrawToFile.
    ''' </summary>
    Function Export2DImageToFile(color As String) As String
        Dim ambience As Double
        Dim zRed As Integer
        Dim zBlue As Integer
        Dim zGreen As Integer
        Dim transColor As Integer
        Dim opaque As Integer
        Dim backtrans As Boolean

        m_kernel.FindColorInPalette(color, ambience, zRed, zGreen, zBlue, opaque, -1)

        transColor = CInt(ambience * 255)
        backtrans = False
        If (transColor < 255) Then
            backtrans = True
        End If

        Return ExportDrawToFile(backtrans, color)
    End Function

    ''' <summary>
    ''' The default size is simply the host object's current size.
    ''' </summary>
    Public Overrides Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)

        w = m_objectwrp.w
        h = m_objectwrp.h
    End Sub
    ''' <summary>
    ''' Fixed answers to the host: no link, no default mouse events or control-bar actions, but
    ''' default visual actions.
    ''' </summary>
    Overrides Function WantLink() As Integer
        Return 0
    End Function

    Overrides Function WantDefaultMouseEvents() As Boolean
        Return False
    End Function

    Overrides Function WantDefaultVisualActions() As Boolean
        Return True
    End Function

    Overrides Function WantDefaultControlBarActions() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The ChangeType functions set only "type" and keep every other key, so switching back
    ''' restores earlier options; call UpdateBmp afterwards to refresh the preview.
    ''' </summary>
    Function ChangeTypeToRecommendButton() As Boolean
        m_content("type") = FacebookRecommendButtonType
    End Function
    Function ChangeTypeToLikeButton() As Boolean
        m_content("type") = FacebookLikeButtonType
    End Function
    Function ChangeTypeToLikeBox() As Boolean
        m_content("type") = FacebookLikeBoxType
    End Function
    Function ChangeTypeToCommentBox() As Boolean
        m_content("type") = FacebookCommentBoxType
    End Function
    ''' <summary>
    ''' The Is functions compare exactly and case-sensitively with the type constants.
    ''' </summary>
    Function IsRecommendButtonType() As Boolean
        Return m_content("type").ToString = FacebookRecommendButtonType

    End Function
    Function IsLikeButtonType() As Boolean
        Return m_content("type").ToString = FacebookLikeButtonType

    End Function

    Function IsLikeBoxType() As Boolean
        Return m_content("type").ToString = FacebookLikeBoxType

    End Function

    Function IsCommentBoxType() As Boolean
        Return m_content("type").ToString = FacebookCommentBoxType

    End Function

    ''' <summary>
    ''' These return true only for the string "1".
    ''' </summary>
    Function IsLikeThisPage() As Boolean
        Return m_content("likethispage").ToString = "1"
    End Function

    Function IsRecommendThisPage() As Boolean
        Return m_content("recommendthispage").ToString = "1"
    End Function

    Function IsCommentThisPage() As Boolean
        Return m_content("commentthispage").ToString = "1"
    End Function

    ''' <summary>
    ''' The Change functions store "1" or "0", the same strings the export methods test.
    ''' </summary>
    Function ChangeLikeThisPage(val As Boolean) As Boolean
        If val = True Then
            m_content("likethispage") = "1"
        Else
            m_content("likethispage") = "0"
        End If
    End Function

    Function ChangeRecommendThisPage(val As Boolean) As Boolean
        If val = True Then
            m_content("recommendthispage") = "1"
        Else
            m_content("recommendthispage") = "0"
        End If
    End Function

    Function ChangeCommentThisPage(val As Boolean) As Boolean
        If val = True Then
            m_content("commentthispage") = "1"
        Else
            m_content("commentthispage") = "0"
        End If
    End Function
End Class
