' Stand-in for the website builder's LMHypKernelWrp10, LMHypPageWRP10 and LMWebCreatorKernelRes10
' assemblies: the kernel, the object wrapper, the page and the base property class.
Namespace LMHypKernelWrp10

    Public Class CLMKernel

        Public isjQueryMobileVersion As Boolean
        Public m_language As String = "en-US"
        Public m_palette As New Dictionary(Of String, Color)
        Public m_page As New LMHypPageWRP10.CLMPage
        Public m_pagename As String = "index"
        Public m_htmlname As String = ""

        Sub GetAppliactionLanguage(ByRef lang As String)
            lang = m_language
        End Sub

        ''' <summary>
        ''' A colour by name; a ":NN" suffix, as in "GlobalColor1:80", gives ambience NN/100.
        ''' </summary>
        Sub FindColorInPalette(name As String, ByRef ambience As Double, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer, ByRef opaque As Integer, index As Integer)
            Dim parts() As String = name.Split(":"c)
            Dim col As Color = m_palette(parts(0))
            ambience = If(parts.Length > 1, CInt(parts(1)) / 100, 1.0)
            r = col.R
            g = col.G
            b = col.B
            opaque = col.A
        End Sub

        ''' <summary>
        ''' The path relative to the current page's folder, with "/" separators.
        ''' </summary>
        Function FileToRelatifPathWeb(path As String) As String
            If String.IsNullOrEmpty(path) Then Return ""
            Dim folder As New Uri(System.IO.Path.GetFullPath(System.IO.Path.GetDirectoryName(m_htmlname)) & "/")
            Return Uri.UnescapeDataString(folder.MakeRelativeUri(New Uri(System.IO.Path.GetFullPath(path))).ToString)
        End Function

        Function GetPageObjectName() As String
            Return m_pagename
        End Function

        Sub GetObjectFromName(name As String, ByRef page As LMHypPageWRP10.CLMPage)
            page = If(name = m_pagename, m_page, Nothing)
        End Sub

        Sub GetCurrentHTMLName(ByRef path As String)
            path = m_htmlname
        End Sub

    End Class

    Public Class CLMObject

        Public m_kernel As CLMKernel
        Public IsFullWidth As Boolean
        Public w As Integer
        Public h As Integer
        Public objectname As String
        Public dllname As String

        Sub New(kernel As CLMKernel, name As String, dll As String)
            m_kernel = kernel
            objectname = name
            dllname = dll
        End Sub

        Sub GetKernel(ByRef kernel As CLMKernel)
            kernel = m_kernel
        End Sub

    End Class

End Namespace

Namespace LMHypPageWRP10

    Public Class CLMPage
        Public WebResLang As String = "en"
    End Class

End Namespace

Namespace LMWebCreatorKernelRes10

    Public Class CLink
    End Class

    ''' <summary>
    ''' The host's properties shared by all elements, shown in its property grid.
    ''' </summary>
    Public Class ClassBasePropertiesObject

        Private m_objet As LMHypKernelWrp10.CLMObject

        Sub SetObjectBase(objet As LMHypKernelWrp10.CLMObject)
            m_objet = objet
        End Sub

        Public Property Link As New CLink
        Public Property ToolTip As String = ""
        Public Property RollOver As String = ""
        Public Property Event_Action As String = ""

    End Class

End Namespace
