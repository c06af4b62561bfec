' Stand-in for the host program's file library (KernFileIO), which cannot be had: reads or writes
' a real file one string a line, for project pages and published pages alike.
Namespace KernFileIO

    Public Class KernFileIO
        Private m_reader As IO.StreamReader
        Private m_writer As IO.StreamWriter

        Public Sub New(ByVal path As String, ByVal write As Boolean)
            If write Then m_writer = New IO.StreamWriter(path) Else m_reader = New IO.StreamReader(path)
        End Sub

        Public Sub WriteString(ByVal text As String)
            m_writer.WriteLine(text)
        End Sub

        ' Reads the next string; at the end of the file it gives "" and returns False.
        Public Function LoadStringW(ByRef text As String) As Boolean
            text = m_reader.ReadLine()
            If text IsNot Nothing Then Return True
            text = ""
            Return False
        End Function

        Public Sub Close()
            If m_writer IsNot Nothing Then m_writer.Close() Else m_reader.Close()
        End Sub
    End Class

End Namespace
