' Stand-in for IWshRuntimeLibrary (the Windows Script Host shell, not to be had here): only
' CreateShortcut and the shortcut's Description, TargetPath, IconLocation and Save. Save writes
' the link file as text lines "Name=Value", readable without Windows.
Namespace IWshRuntimeLibrary

    Public Interface IWshShortcut
        Property Description As String
        Property TargetPath As String
        Property IconLocation As String
        Sub Save()
    End Interface

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As Object
            Return New WshShortcut(PathLink)
        End Function
    End Class

    Public Class WshShortcut
        Implements IWshShortcut

        Private ReadOnly m_PathLink As String

        Public Sub New(ByVal ThePathLink As String)
            m_PathLink = ThePathLink
        End Sub

        Public Property Description As String = "" Implements IWshShortcut.Description
        Public Property TargetPath As String = "" Implements IWshShortcut.TargetPath
        Public Property IconLocation As String = "" Implements IWshShortcut.IconLocation

        Public Sub Save() Implements IWshShortcut.Save
            System.IO.File.WriteAllLines(m_PathLink, {"[Shortcut]", "TargetPath=" & TargetPath, "Description=" & Description, "IconLocation=" & IconLocation})
        End Sub
    End Class
End Namespace
