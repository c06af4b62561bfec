' Stand-in for the host program's kernel wrapper library (LMHypKernelWrp10), which cannot be had:
' the kernel and the object wrapper with only the members that LMRSS and its example host use.
Namespace LMHypKernelWrp10

    Public Class CLMKernel
        ' The web folder, ending in a separator.
        Public WebPath As String = ""

        ' The path of a file in the web folder, relative to that folder and with '/'.
        Public Function FileToRelatifPathWeb(ByVal path As String) As String
            If path.StartsWith(WebPath) Then path = path.Substring(WebPath.Length)
            Return path.Replace("\", "/")
        End Function
    End Class

    Public Class CLMObject
        Private m_kernel As CLMKernel

        Public objectname As String = ""
        Public dllname As String = ""
        Public w As Integer
        Public h As Integer

        Public Sub New(ByVal kernel As CLMKernel)
            m_kernel = kernel
        End Sub

        Public Sub GetKernel(ByRef kernel As CLMKernel)
            kernel = m_kernel
        End Sub
    End Class

End Namespace
