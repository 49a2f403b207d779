' One drive row that keeps its DriveInfo, which Main re-reads on each tick.
Imports System.IO

Public Class Item

    Public Info As IO.DriveInfo

#Region "OpenInExplorer"

    Public Declare Auto Function ShellExecute Lib "shell32.dll" (ByVal hwnd As Integer, ByVal operation As String, ByVal filename As String, ByVal parameters As String, ByVal Directory As String, ByVal ShowCmd As Integer) As Integer
    Private Sub Item_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.MouseLeftButtonDown
        ' The "explore" verb opens the drive's root folder in Explorer; the final argument 1 is
        ' the show command.
        ShellExecute(0, "explore", vbNullString, vbNullString, Info.RootDirectory.FullName, 1)
    End Sub

#End Region

    Sub New(ByVal Drive As IO.DriveInfo)
        InitializeComponent()
        Info = Drive
    End Sub
End Class
