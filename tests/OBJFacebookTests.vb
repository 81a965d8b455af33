''' <summary>
''' Each test joins the element as the host does: the stand-ins are created and Init is called.
''' </summary>
Public Class OBJFacebookTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own random folder. m_file
    ''' is overwritten by each Written call.
    ''' </summary>
    Private m_dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private m_file As String = Path.Combine(m_dir, "out.txt")

    ''' <summary>
    ''' lang is the application language, which sets the image-name suffix. pagelang is the page's
    ''' resource language, which sets the locale. jqm turns on the mobile full-width mode.
    ''' </summary>
    Private Function NewElement(Optional lang As String = "en-US", Optional pagelang As String = "en", Optional jqm As Boolean = False) As OBJFacebook
        Directory.CreateDirectory(m_dir)
        Dim kernel As New CLMKernel With {.m_language = lang, .isjQueryMobileVersion = jqm, .m_htmlname = Path.Combine(m_dir, "index.html")}
        kernel.m_palette("GlobalColor1") = Color.Navy
        kernel.m_palette("GlobalColor2") = Color.Red
        kernel.m_page.WebResLang = pagelang
        Dim obj As New OBJFacebook
        obj.Init(New CLMObject(kernel, "fb1", "LMFacebook"))
        Return obj
    End Function

    ''' <summary>
    ''' Runs an export or a save into a new file and gives back the text written.
    ''' </summary>
    Private Function Written(export As Action(Of KernFileIO.KernFileIO)) As String
        ' The file is emptied before the action runs, so the returned text is only that action's
        ' output.
        export(New KernFileIO.KernFileIO(m_file, True))
        Return File.ReadAllText(m_file)
    End Function

    Private Function Markup(obj As OBJFacebook) As String
        ' The literal 0 goes to a ByRef tab parameter, so any change the export makes to it is
        ' discarded.
        Return Written(Sub(f) obj.ExportHTMLLayoutObjectPre(f, "", "", "", "fb1", 0))
    End Function

    Private Function Script(obj As OBJFacebook) As String
        Return Written(Sub(f) obj.ExportToDHTML(f, "fb1", ""))
    End Function

    <Fact>
    Public Sub AddGivesLikeButtonSizedFromPreview()
        Dim obj As OBJFacebook = NewElement()
        Assert.True(obj.IsLikeButtonType())
        Assert.Equal("standard", obj.m_content("likebuttontype").ToString)
        Assert.NotNull(obj.m_bmpThumbnail)
        ' A new element is a standard like button with share on, sized 120 by 20.
        Assert.Equal(120, obj.m_objectwrp.w)
        Assert.Equal(20, obj.m_objectwrp.h)
        Assert.False(obj.m_objectwrp.IsFullWidth)
    End Sub

    <Fact>
    Public Sub JQueryMobileIsFullWidthAndHeightKeepsPreviewRatio()
        Dim obj As OBJFacebook = NewElement(jqm:=True)
        Assert.True(obj.m_objectwrp.IsFullWidth)
        ' In mobile mode the width is the host's to set. UpdateBmp keeps the preview's ratio, so
        ' 600 wide gives 100 high, the same 6:1 as 120 by 20.
        obj.m_objectwrp.w = 600
        obj.UpdateBmp()
        Assert.Equal(600, obj.m_objectwrp.w)
        Assert.Equal(100, obj.m_objectwrp.h)
    End Sub

    <Fact>
    Public Sub EditInTabChangesOnlyTheBoundElement()
        Dim first As OBJFacebook = NewElement()
        Dim second As OBJFacebook = NewElement()
        Dim page As New TabPage
        first.ShowTabElement(page)
        Dim panel As TabFacebook = page.Controls(0)
        ' Choosing index 2 in the type combo turns the first element into a comment box. Setting
        ' the count to 10 then appears as data-numposts, while data-href stays empty because no
        ' URL was entered.
        panel.Controls.OfType(Of ComboBox)().First().SelectedIndex = 2
        panel.Controls.OfType(Of NumericUpDown)().First().Value = 10
        Assert.Contains("<div class=""fb-comments"" data-href="""" data-width=""220"" data-numposts=""10""", Markup(first))
        Assert.Equal(220, first.m_objectwrp.w)

        Dim other As New TabPage
        second.ShowTabElement(other)
        ' ShowTabElement reuses the same panel instance, and Reset refilled it from the second
        ' element, which is still a like button.
        Assert.Same(panel, other.Controls(0))
        Assert.Equal(0, panel.Controls.OfType(Of ComboBox)().First().SelectedIndex)
        panel.Controls.OfType(Of ComboBox)().First().SelectedIndex = 1
        panel.Controls.OfType(Of CheckBox)().First(Function(c) c.Text = "Friend faces").Checked = True
        Assert.True(second.IsRecommendButtonType())
        Assert.Equal("1", second.m_content("recommendbuttonfriendface").ToString)
        Assert.True(first.IsCommentBoxType())
        ' After the rebinding, the friend-face edit reached only the second element; the first
        ' keeps its "0" and its comment-box type.
        Assert.Equal("0", first.m_content("recommendbuttonfriendface").ToString)
    End Sub

    <Fact>
    Public Sub PreviewDrawsBitmapAndNamesItself()
        Dim obj As OBJFacebook = NewElement()
        Dim bmp As New Bitmap(200, 50)
        Using g As Graphics = Graphics.FromImage(bmp)
            obj.Draw(g, 0, 0, 200, 50)
        End Using
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(10, 10).ToArgb)
        Assert.Equal(150, bmp.GetPixel(150, 40).A)
        Assert.Equal("Facebook", obj.GetPresetName())
        ' The image name joins the type, "share" when sharing is on, and the layout. English adds
        ' no language suffix.
        Assert.Equal("facebook_like_share_standard", obj.GetImageName())
    End Sub

    <Fact>
    Public Sub ImageNameFollowsShareLayoutAndFrench()
        Dim obj As OBJFacebook = NewElement("fr-FR")
        obj.ChangeTypeToRecommendButton()
        obj.m_content("recommendbuttonshare") = "0"
        obj.m_content("recommendbuttontype") = OBJFacebook.FacebookLikeButtonTypeBoxCount
        ' Share off drops "share" from the name, and the French application language appends
        ' "_fr". The comment box name has no layout part.
        Assert.Equal("facebook_recommend_box_count_fr", obj.GetImageName())
        obj.ChangeTypeToCommentBox()
        Assert.Equal("facebook_comment_fr", obj.GetImageName())
    End Sub

    <Fact>
    Public Sub SaveAndLoadKeepTheType()
        Dim obj As OBJFacebook = NewElement()
        obj.m_content("likebuttontype") = OBJFacebook.FacebookLikeButtonTypeButton
        Dim json As String = Written(Sub(f) obj.Save(f))
        Assert.Contains("""type"":""likebutton""", json)

        Dim reopened As OBJFacebook = NewElement()
        ' The type is switched first so the load has to restore it. The width of 120 shows the
        ' size is recomputed for the loaded type.
        reopened.ChangeTypeToCommentBox()
        Assert.True(reopened.Load(New KernFileIO.KernFileIO(m_file)))
        Assert.True(reopened.IsLikeButtonType())
        Assert.Equal("button", reopened.m_content("likebuttontype").ToString)
        Assert.Equal(120, reopened.m_objectwrp.w)
    End Sub

    <Fact>
    Public Sub LoadOfBadDataKeepsSettings()
        Dim obj As OBJFacebook = NewElement()
        obj.ChangeTypeToCommentBox()
        ' The file is not valid JSON, so Load returns False and the element stays a comment box.
        Written(Sub(f) f.WriteString("not json {"))
        Assert.False(obj.Load(New KernFileIO.KernFileIO(m_file)))
        Assert.True(obj.IsCommentBoxType())
    End Sub

    <Fact>
    Public Sub CopyTakesSettingsOfOther()
        Dim original As OBJFacebook = NewElement()
        original.ChangeTypeToCommentBox()
        original.m_content("commentnumber") = "10"
        Dim copy As OBJFacebook = NewElement()
        copy.CopyFrom(original)
        Assert.True(copy.IsCommentBoxType())
        Assert.Equal("10", copy.m_content("commentnumber").ToString)
        ' CopyFrom takes the type, the settings and the size of the comment box (220).
        Assert.Equal(220, copy.m_objectwrp.w)
        ' Changing the copy leaves the original a comment box, so the two do not share settings.
        copy.ChangeTypeToLikeButton()
        Assert.True(original.IsCommentBoxType())
    End Sub

    <Fact>
    Public Sub PublishWritesMarkupCssAndScript()
        Dim obj As OBJFacebook = NewElement()
        ' The locale en_US comes from page language "en". href is empty because no URL is set, and
        ' share=true is the default.
        Assert.Contains("<div id='fb1'><iframe src=""http://www.facebook.com/plugins/like.php?locale=en_US&amp;href=&amp;width&amp;layout=standard&amp;action=like&amp;show_faces=false&amp;share=true""", Markup(obj))

        Dim css As String = Written(Sub(f) obj.ExportCSSObject(f, "", "", "fb1", 3, True, 10, 20, 120, 20))
        Assert.StartsWith("#fb1 { position:absolute; left:10px; top:20px; width:120px; height:20px; z-index:3; visibility:visible; }", css)
        ' After the base position rule come the element's own rules: the padded box and an iframe
        ' stretched to fill it.
        Assert.Contains("#fb1 { background:url( );background-repeat:no-repeat; padding: 10px; width: 120px; height:20px;overflow: hidden; }", css)
        Assert.Contains("#fb1 iframe { height: 100% !important; width: 100% !important; }", css)

        Dim js As String = Script(obj)
        ' With "this page" on, the address is taken from location.href when the page runs. The SDK
        ' is added only when no fb-root exists yet, so it loads once per page.
        Assert.Contains("url = location.href;", js)
        Assert.Contains("$('#fb1 iframe').attr('src',src);", js)
        Assert.Contains("if($('#fb-root').size() == 0)", js)
        Assert.Contains("https://connect.facebook.net/en_US/sdk.js", js)
    End Sub

    <Fact>
    Public Sub ScriptFillsAddressOnlyWithoutCustomUrl()
        Dim obj As OBJFacebook = NewElement()
        obj.ChangeTypeToRecommendButton()
        obj.ChangeRecommendThisPage(False)
        obj.m_content("recommendthisurl") = "http://custom.example"
        ' A custom URL goes straight into the markup, and the script then sets no url.
        Assert.Contains("href=http://custom.example&amp;", Markup(obj))
        Assert.DoesNotContain("var url", Script(obj))

        obj.m_content("recommendthisurl") = ""
        Dim js As String = Script(obj)
        ' An empty custom URL falls back to the fixed address, with no use of location.href.
        Assert.Contains("var url = 'http://www.sitebuilder.example';", js)
        Assert.DoesNotContain("location.href", js)

        obj.ChangeTypeToCommentBox()
        obj.ChangeCommentThisPage(True)
        ' On a page opened from a file: address, the comment box gets the fixed address instead of
        ' location.href.
        Assert.Contains("url = location.href;if(location.protocol == ""file:"") url = 'http://www.sitebuilder.example';$('#fb1 .fb-comments').attr('data-href', url)", Script(obj))
    End Sub

    <Fact>
    Public Sub LocaleFollowsPageLanguage()
        Assert.Contains("locale=fr_FR&amp;", Markup(NewElement(pagelang:="fr")))
        Assert.Contains("connect.facebook.net/fr_FR/", Script(NewElement(pagelang:="fr")))
        ' "fr" maps to fr_FR, while "it" falls back to en_US.
        Assert.Contains("locale=en_US&amp;", Markup(NewElement(pagelang:="it")))
    End Sub

    <Fact>
    Public Sub BorderRuleOnlyForPositiveWidth()
        Dim obj As OBJFacebook = NewElement()
        ' "0" in m_displayBox(3) gives no border rule. "2" gives a 2 px border coloured from
        ' GlobalColor2, which is red here.
        obj.m_displayBox(3) = "0"
        Assert.DoesNotContain("border:solid", Written(Sub(f) obj.ExportCSSObject(f, "", "", "fb1", 1, True, 0, 0, 120, 20)))
        obj.m_displayBox(3) = "2"
        Assert.Contains("border:solid 2px; border-color:rgb( 255,0,0) ;", Written(Sub(f) obj.ExportCSSObject(f, "", "", "fb1", 1, True, 0, 0, 120, 20)))
    End Sub

    <Fact>
    Public Sub PropertyGridHidesHostProperties()
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(NewElement().GetPropertyClass())
        For Each name As String In {"Link", "ToolTip", "RollOver", "Event_Action", "Code"}
            ' The host's shared properties and Code are hidden from the grid.
            Assert.False(props(name).IsBrowsable, name)
        Next
        Assert.Equal(Drawing.Design.UITypeEditorEditStyle.DropDown, New CSocialEditor().GetEditStyle(Nothing))
    End Sub

    <Fact>
    Public Sub HostLayoutAndTabs()
        Dim obj As OBJFacebook = NewElement()
        Dim bMove, bProp, bLeft, bTop, bRight, bBottom As Boolean
        obj.GetAnchorFlags(bMove, bProp, bLeft, bTop, bRight, bBottom)
        Assert.Equal({True, False, True, True, True, True}, {bMove, bProp, bLeft, bTop, bRight, bBottom})
        Dim w, h As Integer
        obj.GetDefaultWH(w, h)
        Assert.Equal({120, 20}, {w, h})
        Assert.Equal("FACEBOOK {", obj.SetPageMarkerTag())
        Assert.Equal("fb1", obj.ObjectName)
        Assert.Equal(0, obj.WantLink())
        Assert.Equal({False, True, False}, {obj.WantDefaultMouseEvents(), obj.WantDefaultVisualActions(), obj.WantDefaultControlBarActions()})

        Dim options As New KernelManageObject.CLMTabOptions
        obj.SetTabOptions(options)
        ' SetTabOptions shows the control and labels it "Facebook" with the object name.
        ' SetTabPosition passes the size and nine flags, which the label lists in order.
        Assert.True(options.Visible)
        Assert.Equal("Facebook: fb1", options.m_label.Text)
        Dim position As New KernelManageObject.CLMTabOptions
        obj.SetTabPosition(position)
        Assert.True(position.Visible)
        Assert.Equal("fb1 120x20: True True True False False True False False True", position.m_label.Text)
    End Sub

End Class
