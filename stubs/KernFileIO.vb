' Stand-in for the website builder's KernFileIO assembly: text written to and read from one file.
Namespace KernFileIO

    Public Class KernFileIO

        Public m_path As String

        ''' <summary>
        ''' Opens the file; for writing it starts empty.
        ''' </summary>
        Sub New(path As String, Optional write As Boolean = False)
            m_path = path
            If write Then System.IO.File.WriteAllText(path, "")
        End Sub

        Sub WriteString(s As String)
            System.IO.File.AppendAllText(m_path, s)
        End Sub

        ''' <summary>
        ''' Reads back the text that WriteString wrote.
        ''' </summary>
        Sub LoadStringW(ByRef s As String)
            s = System.IO.File.ReadAllText(m_path)
        End Sub

    End Class

End Namespace
