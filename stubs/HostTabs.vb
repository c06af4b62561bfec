' Stand-in for the host program's option and position tabs, which cannot be had: each shows what
' the object gives it.
Public Class HostOptionsTab
    Inherits Label

    Public Sub Init(ByVal objet As LMHypKernelWrp10.CLMObject, ByVal name As String)
        Text = "Options of " & objet.objectname & " (" & name & ")"
    End Sub
End Class

Public Class HostPositionTab
    Inherits Label

    Public Sub InitTP(ByVal objet As LMHypKernelWrp10.CLMObject, ByVal ParamArray flags As Boolean())
        Text = "Position of " & objet.objectname & ": " & String.Join(", ", flags)
    End Sub
End Class
