' Stand-in for the website builder's KernelManageObject assembly: the base class of its elements.
' The host program is not rebuilt; only the members that the plug-in uses are here.
Namespace KernelManageObject

    Public MustInherit Class CLMManageObject

        ''' <summary>
        ''' The host's object wrapper (LMHypKernelWrp10.CLMObject), handed in through Init.
        ''' </summary>
        Public m_privateobjectwrp As Object

        ''' <summary>
        ''' The host's cache of editor panels by dll name, shared by all elements.
        ''' </summary>
        Public Shared m_tabelems As New Dictionary(Of String, Control)

        Public MustOverride Sub Init(objet As Object)
        Public MustOverride Sub GetAnchorFlags(ByRef bMove As Boolean, ByRef bForceProportional As Boolean, ByRef bLeft As Boolean, ByRef bTop As Boolean, ByRef bRight As Boolean, ByRef bBottom As Boolean)
        Public MustOverride ReadOnly Property ObjectName() As String
        Public MustOverride Function Load(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Public MustOverride Function SetPageMarkerTag() As String
        Public MustOverride Function Save(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Public MustOverride Sub Draw(graf As System.Drawing.Graphics, xi As Integer, yi As Integer, wi As Integer, hi As Integer)
        Public MustOverride Sub DrawThumbnail(graf As System.Drawing.Graphics, wi As Integer, hi As Integer)
        Public MustOverride Sub ReGenerate()
        Public MustOverride Function ExportHTMLLayoutObjectPre(fio As KernFileIO.KernFileIO, strFrameStart As String, strFrameEnd As String, alt As String, userid As String, ByRef tab As Integer) As Boolean
        Public MustOverride Function ExportToDHTML(fio As KernFileIO.KernFileIO, userid As String, strBaseParam As String) As Boolean
        Public MustOverride Function GetPresetName() As String
        Public MustOverride Function GetPropertyClass() As Object
        Public MustOverride Sub ShowTabElement(tab As TabPage)
        Public MustOverride Sub SetTabOptions(tab As Object)
        Public MustOverride Sub SetTabPosition(tab As Object)
        Public MustOverride Sub CopyFrom(obj As CLMManageObject)
        Public MustOverride Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        Public MustOverride Function WantLink() As Integer
        Public MustOverride Function WantDefaultMouseEvents() As Boolean
        Public MustOverride Function WantDefaultVisualActions() As Boolean
        Public MustOverride Function WantDefaultControlBarActions() As Boolean

        ''' <summary>
        ''' The host's base rule for an element: its position, size, stacking order and visibility.
        ''' </summary>
        Public Overridable Function ExportCSSObject(fio As KernFileIO.KernFileIO, strCSSObj As String, strCSSFrame As String, userid As String, zindex As Integer, visible As Boolean, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
            fio.WriteString("#" & userid & " { position:absolute; left:" & x & "px; top:" & y & "px; width:" & w & "px; height:" & h & "px; z-index:" & zindex & "; visibility:" & If(visible, "visible", "hidden") & "; " & strCSSObj & "}" & vbCrLf)
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The host's options and position tabs, which the element sets up late-bound.
    ''' </summary>
    Public Class CLMTabOptions : Inherits UserControl

        Public m_label As New Label With {.Dock = DockStyle.Fill}

        Sub New()
            Controls.Add(m_label)
            Dock = DockStyle.Fill
            Visible = False
        End Sub

        Sub Init(objwrp As LMHypKernelWrp10.CLMObject, name As String)
            m_label.Text = name & ": " & objwrp.objectname
        End Sub

        Sub InitTP(objwrp As LMHypKernelWrp10.CLMObject, ParamArray flags() As Boolean)
            m_label.Text = objwrp.objectname & " " & objwrp.w & "x" & objwrp.h & ": " & String.Join(" ", flags)
        End Sub

    End Class

End Namespace
