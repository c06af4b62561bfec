' Stand-in for the host program's kernel resource library (LMWebCreatorKernelRes10), which cannot
' be had: the base of property classes, the link class and the string splitter that LMRSS uses.
Namespace LMWebCreatorKernelRes10

    Public Class ClassBasePropertiesObject
        Private m_objet As LMHypKernelWrp10.CLMObject

        Public Property Maximize As Boolean
        Public Property ToolTip As String = ""
        Public Property RollOver As String = ""
        Public Property Link As CLink
        Public Property Event_Action As String = ""

        Public Sub SetObjectBase(ByVal objet As LMHypKernelWrp10.CLMObject)
            m_objet = objet
        End Sub

        Public ReadOnly Property Width As Integer
            Get
                Return m_objet.w
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return m_objet.h
            End Get
        End Property
    End Class

    Public Class CLink
    End Class

    Public Module KernelStrings
        Public Function LMSplitString(ByVal text As String, ByVal separator As String) As String()
            Return text.Split(New String() {separator}, StringSplitOptions.None)
        End Function
    End Module

End Namespace
