''' <summary>
''' The start: a short program doing the website builder's part for one Facebook element, with the
''' host stand-ins. Usage: LMFacebookExample site-folder [language]
''' </summary>
Module Program

    Sub Main(args() As String)
        ' Only the first argument is required; with none, indexing args throws before anything
        ' else runs. GetFullPath makes the folder absolute, so element.json and index.html land in
        ' the same place.
        Dim folder As String = Path.GetFullPath(args(0))
        ' The language must have at least two characters, because its first two letters become the
        ' page's web-resource language on the line that sets WebResLang.
        Dim lang As String = If(args.Length > 1, args(1), "en-US")
        Directory.CreateDirectory(folder)
        ' Paths from FileToRelatifPathWeb are made relative to the folder of this index.html.
        Dim kernel As New CLMKernel With {.m_language = lang, .m_htmlname = Path.Combine(folder, "index.html")}
        ' FindColorInPalette looks colours up by name and throws for a name missing here. The
        ' tests show the border colour coming from GlobalColor2.
        kernel.m_palette("GlobalColor1") = Color.SteelBlue
        kernel.m_palette("GlobalColor2") = Color.Navy
        kernel.m_page.WebResLang = lang.Substring(0, 2)
        Dim element As New OBJFacebook
        ' Init has to run first: it binds the element to the wrapper and gives it its default type
        ' and size, which the preview and the tabs below read.
        element.Init(New CLMObject(kernel, "fb1", "LMFacebook"))
        Dim json As String = Path.Combine(folder, "element.json")
        ' The load runs only when a saved file exists. A failed load returns False and leaves the
        ' defaults, and that result is ignored here.
        If File.Exists(json) Then element.Load(New KernFileIO.KernFileIO(json))

        Dim preview As New PictureBox With {.Location = New Point(10, 10), .BorderStyle = BorderStyle.FixedSingle}
        AddHandler preview.Paint, Sub(s, e) element.Draw(e.Graphics, 0, 0, element.m_objectwrp.w, element.m_objectwrp.h)
        Dim thumbnail As New PictureBox With {.Location = New Point(10, 250), .Size = New Size(32, 32), .BorderStyle = BorderStyle.FixedSingle}
        AddHandler thumbnail.Paint, Sub(s, e) element.DrawThumbnail(e.Graphics, 32, 32)
        Dim name As New Label With {.Location = New Point(50, 258), .Text = element.GetPresetName(), .AutoSize = True}
        Dim tabs As New TabControl With {.Location = New Point(10, 300), .Size = New Size(360, 280)}
        tabs.TabPages.AddRange({New TabPage("Facebook"), New TabPage("Options"), New TabPage("Position")})
        ' ShowTabElement puts the element's editor panel into the first page. The panel is shared,
        ' and it is rebound on each call.
        element.ShowTabElement(tabs.TabPages(0))
        Dim options As New KernelManageObject.CLMTabOptions
        Dim position As New KernelManageObject.CLMTabOptions
        tabs.TabPages(1).Controls.Add(options)
        tabs.TabPages(2).Controls.Add(position)
        ' The element fills these controls and makes them visible, since they start hidden.
        element.SetTabOptions(options)
        element.SetTabPosition(position)
        Dim grid As New PropertyGrid With {.Location = New Point(380, 300), .Size = New Size(250, 280), .SelectedObject = element.GetPropertyClass()}
        Dim save As New Button With {.Text = "Save", .Location = New Point(380, 590)}
        ' Opening with write True empties element.json before Save writes to it, so each save
        ' replaces the previous one.
        AddHandler save.Click, Sub() element.Save(New KernFileIO.KernFileIO(json, True))
        Dim publish As New Button With {.Text = "Publish", .Location = New Point(470, 590)}
        AddHandler publish.Click, Sub() Export(element, kernel.m_htmlname)

        ' Like the host, the window follows the element's size and repaints its preview after edits.
        Dim timer As New Timer With {.Interval = 300, .Enabled = True}
        ' The preview is kept 2 pixels wider and taller than the element, leaving room for the
        ' one-pixel FixedSingle border on each side. Repainting every 300 ms picks up the size
        ' changes that edits make.
        AddHandler timer.Tick, Sub()
                                   preview.Size = New Size(element.m_objectwrp.w + 2, element.m_objectwrp.h + 2)
                                   preview.Invalidate()
                               End Sub
        Dim form As New Form With {.Text = "LMFacebook example", .ClientSize = New Size(640, 630)}
        form.Controls.AddRange({preview, thumbnail, name, tabs, grid, save, publish})
        Application.Run(form)
    End Sub

    ''' <summary>
    ''' Publishes the page: the element's CSS in a style, its markup in the body, its script last.
    ''' </summary>
    Sub Export(element As OBJFacebook, html As String)
        ' Opening for writing empties index.html. Every later WriteString appends, so the file
        ' follows the order of the calls below.
        Dim fio As New KernFileIO.KernFileIO(html, True)
        fio.WriteString("<!DOCTYPE html>" & vbCrLf & "<html><head><meta charset=""utf-8"">" & vbCrLf & "<script src=""https://code.jquery.com/jquery-1.12.4.min.js""></script>" & vbCrLf & "<style>" & vbCrLf)
        ' The element is placed at 10,10 with z-index 1 and its current size. Its override writes
        ' the base position rule and then its own rules.
        element.ExportCSSObject(fio, "", "", "fb1", 1, True, 10, 10, element.m_objectwrp.w, element.m_objectwrp.h)
        fio.WriteString("</style></head><body>" & vbCrLf)
        element.ExportHTMLLayoutObjectPre(fio, "", "", "", "fb1", 0)
        fio.WriteString(vbCrLf & "<script>")
        ' The script uses $, so it depends on the jQuery tag written into the head above.
        element.ExportToDHTML(fio, "fb1", "")
        fio.WriteString("</script>" & vbCrLf & "</body></html>" & vbCrLf)
    End Sub

End Module
