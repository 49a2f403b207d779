' Builds and refreshes a panel of drive rows, each showing the drive's label, its free and total
' space in gigabytes, and a usage bar. Load applies a locale, creates an Item for each qualifying
' drive, sizes the control to the row count, and starts a DispatcherTimer whose Tick handler
' rewrites every row from its stored DriveInfo. Row text comes from format strings in the locale
' resource dictionary that LoadLocale swaps in, so a locale must be loaded before rows are built.
' BaseTile wraps Main for TileLib and forwards load, unload and locale changes to it.
Imports System
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

''' <summary>
''' Holds one Item row for each ready fixed or removable drive, stacked in the Rows panel. A timer
''' refreshes the rows every three seconds.
''' </summary>
Public Class Main

    ''' <summary>
    ''' Folder of the running assembly; LoadLocale looks for its Localization subfolder here.
    ''' </summary>
    Shared path As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

#Region "Init"

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Declared with no return type, so it returns Object: a ten-element array holding a name, two
    ''' images loaded from pack URIs, several strings and two Booleans.
    ''' </summary>
    Public Shared Function GetInfo()
        Return {
          "DriveMeter", _
          New Windows.Media.Imaging.BitmapImage(New Uri("/DriveMeter;component/Resources/Icon.png", UriKind.Relative)), _
          New Windows.Media.Imaging.BitmapImage(New Uri("/DriveMeter;component/Resources/Icon_small.png", UriKind.Relative)), _
          "Example Gadget Team", _
          "© 2009", _
          "http://gadgets.example/", _
          "Drive Meter Final", _
          "Отображает количество свободного места на жестких и съемных дисках.", _
          False, _
          False}
    End Function

    Public Function Load() As UserControl
        ' Must come first, because AddItem formats its text with the LocalDrive and Size resources
        ' from this dictionary.
        LoadLocale("English")
        Dim i As Integer

        For i = 0 To FileIO.FileSystem.Drives.Count - 1
            If (FileIO.FileSystem.Drives.Item(i).DriveType = IO.DriveType.Fixed Or FileIO.FileSystem.Drives.Item(i).DriveType = IO.DriveType.Removable) Then
                AddItem(FileIO.FileSystem.Drives.Item(i))
            End If
        Next
        ' Each row takes 25 units plus 1 for spacing, less 5 overall; for example, three rows give
        ' 3*25 + 3 - 5 = 73.
        Me.Height = Rows.Children.Count * 25 + Rows.Children.Count - 5
        Me.MinHeight = Me.Height

        ' Assigning the WithEvents field attaches Timer_Tick through its Handles clause, so the
        ' first refresh comes one interval after Load.
        Timer = New DispatcherTimer()
        Timer.Interval = TimeSpan.FromSeconds(3)
        Timer.Start()

        Return Me
    End Function

    ''' <summary>
    ''' Load must have run first, or Timer is still Nothing.
    ''' </summary>
    Public Sub UnLoad()
        Timer.Stop()
    End Sub

#End Region

    Private Sub AddItem(ByVal Drive As IO.DriveInfo)
        If Drive.IsReady = True Then
            Dim Panel As New Item(Drive)
            If Drive.DriveType = IO.DriveType.Removable Then
                Panel.DriveImage.Source = New BitmapImage(New Uri("/DriveMeter;component/Resources/FlashImage.png", UriKind.Relative))
            ElseIf Drive.DriveType = IO.DriveType.Fixed Then
                ' Compares the first two characters, such as "C:", of the system folder's root
                ' with this drive's name. Only the system drive gets this image, and other fixed
                ' drives get no image here.
                If Left(FileIO.FileSystem.GetDirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)).Root.Name, 2) = Left(Drive.Name, 2) Then
                    Panel.DriveImage.Source = New BitmapImage(New Uri("/DriveMeter;component/Resources/HardImage(Windows).png", UriKind.Relative))
                End If
            End If
            If Drive.VolumeLabel = vbNullString Then
                Panel.DriveLabel.Text = String.Format(Me.TryFindResource("LocalDrive"), Left(Drive.Name, 2))
            Else
                Panel.DriveLabel.Text = String.Format("{0} ({1})", Drive.VolumeLabel, Left(Drive.Name, 2))
            End If
            ' Bytes are divided by 1024 three times and rounded to two places; for example,
            ' 536870912000 bytes becomes 500.
            Panel.Size.Text = String.Format(TryFindResource("Size"), Math.Round(Drive.TotalFreeSpace / 1024 / 1024 / 1024, 2), Math.Round(Drive.TotalSize / 1024 / 1024 / 1024, 2))
            ' The bar shows used space, which is the rounded total minus the rounded free space,
            ' out of the rounded total.
            Panel.Bar.Value = Math.Round(Drive.TotalSize / 1024 / 1024 / 1024, 2) - Math.Round(Drive.TotalFreeSpace / 1024 / 1024 / 1024, 2)
            Panel.Bar.Maximum = Math.Round(Drive.TotalSize / 1024 / 1024 / 1024, 2)
            Rows.Children.Add(Panel)
            ' A ratio of total to free of at least 10 means 10% or less is free. For example,
            ' 500/50 = 10 turns the bar red, while 500/60 ≈ 8.3 leaves it blue. If free space
            ' rounds to 0, the Double division gives Infinity, which also turns it red.
            If Math.Round(Drive.TotalSize / 1024 / 1024 / 1024, 2) / Math.Round(Drive.TotalFreeSpace / 1024 / 1024 / 1024, 2) >= 10 Then
                Panel.Bar.Foreground = New SolidColorBrush(Colors.Red)
            Else
                Panel.Bar.Foreground = New SolidColorBrush(Color.FromRgb(49, 170, 219))
            End If
        End If
    End Sub

    Private WithEvents Timer As DispatcherTimer

    ''' <summary>
    ''' Only rows made by Load are refreshed; a drive attached later gets no row. Any exception ends
    ''' the tick silently, leaving the remaining rows unchanged until the next tick.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Try
            Dim i As Integer

            For i = 0 To Rows.Children.Count - 1
                If DirectCast(Rows.Children(i), Item).Info.IsReady = False Then
                    ' Removes the first row whose drive is no longer ready and ends the tick, so
                    ' at most one row is removed per tick and later rows wait for the next one.
                    Rows.Children.RemoveAt(i)
                    Exit Sub
                End If
                If DirectCast(Rows.Children(i), Item).Info.VolumeLabel = vbNullString Then
                    DirectCast(Rows.Children(i), Item).DriveLabel.Text = String.Format(Me.TryFindResource("LocalDrive"), Left(DirectCast(Rows.Children(i), Item).Info.Name, 2))
                Else
                    DirectCast(Rows.Children(i), Item).DriveLabel.Text = String.Format("{0} ({1})", DirectCast(Rows.Children(i), Item).Info.VolumeLabel, Left(DirectCast(Rows.Children(i), Item).Info.Name, 2))
                End If
                DirectCast(Rows.Children(i), Item).Size.Text = String.Format(TryFindResource("Size"), Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalFreeSpace / 1024 / 1024 / 1024, 2), Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalSize / 1024 / 1024 / 1024, 2))
                DirectCast(Rows.Children(i), Item).Bar.Value = Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalSize / 1024 / 1024 / 1024, 2) - Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalFreeSpace / 1024 / 1024 / 1024, 2)
                DirectCast(Rows.Children(i), Item).Bar.Maximum = Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalSize / 1024 / 1024 / 1024, 2)
                If Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalSize / 1024 / 1024 / 1024, 2) / Math.Round(DirectCast(Rows.Children(i), Item).Info.TotalFreeSpace / 1024 / 1024 / 1024, 2) >= 10 Then
                    DirectCast(Rows.Children(i), Item).Bar.Foreground = New SolidColorBrush(Colors.Red)
                Else
                    DirectCast(Rows.Children(i), Item).Bar.Foreground = New SolidColorBrush(Color.FromRgb(49, 170, 219))
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LoadLocale(ByVal name As String)
        Dim locale As New ResourceDictionary()
        ' Tries the requested locale file, then English. If neither exists, a warning is shown and
        ' an empty dictionary is merged.
        If System.IO.File.Exists(String.Format("{0}\Localization\{1}.locale.xaml", path, name)) Then
            locale.Source = New Uri(String.Format("{0}\Localization\{1}.locale.xaml", path, name))
        ElseIf System.IO.File.Exists(String.Format("{0}\Localization\English.locale.xaml", path)) Then
            locale.Source = New Uri(String.Format("{0}\Localization\English.locale.xaml", path))
        Else
            MessageBox.Show(name & "localization file not found!", Nothing, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
        ' Clearing first keeps only one locale dictionary merged, so TryFindResource sees the new
        ' strings. Row text changes only when it is next formatted.
        Resources.MergedDictionaries.Clear()
        Resources.MergedDictionaries.Add(locale)
    End Sub

End Class

Public Class BaseTile
    Inherits TileLib.BaseTile

    ''' <summary>
    ''' Set by Load; Unload and ChangeLocale depend on it.
    ''' </summary>
    Dim Content As Main

    Public Overrides Function Load() As UserControl
        Content = New Main()
        Return Content.Load()
    End Function

    Public Overrides Sub Unload()
        MyBase.Unload()
        Content.UnLoad()
    End Sub

    Public Overrides Sub ChangeLocale(ByVal locale As String)
        MyBase.ChangeLocale(locale)
        Content.LoadLocale(locale)
    End Sub

End Class
