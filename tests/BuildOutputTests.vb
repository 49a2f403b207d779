''' <summary>
''' WPF can't run here, so these tests check what the tile needs from its build: the resources
''' that the pack URIs name, and the locale file beside DriveMeter.dll.
''' </summary>
Public Class BuildOutputTests

    ''' <summary>src/ and its build output for this configuration, found from tests/bin/Config/tfm/.</summary>
    Shared ReadOnly SourceFolder As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "src"))
    Shared ReadOnly OutputFolder As String = Path.Combine(SourceFolder, "bin", New DirectoryInfo(Path.Combine(AppContext.BaseDirectory, "..")).Name, "net48")

    ''' <summary>The keys of DriveMeter.g.resources, where WPF keeps compiled XAML and Resource items.</summary>
    Private Shared Function WpfResourceKeys() As List(Of String)
        Dim keys As New List(Of String)
        Dim assembly = Reflection.Assembly.LoadFrom(Path.Combine(OutputFolder, "DriveMeter.dll"))
        Using stream = assembly.GetManifestResourceStream("DriveMeter.g.resources")
            Assert.NotNull(stream)
            Using reader As New System.Resources.ResourceReader(stream)
                Dim entries = reader.GetEnumerator()
                While entries.MoveNext()
                    keys.Add(CStr(entries.Key))
                End While
            End Using
        End Using
        Return keys
    End Function

    <Fact>
    Public Sub BothControlsAreCompiledIntoTheAssemblyThePackUrisName()
        Dim keys = WpfResourceKeys()
        Assert.Contains("drivemeter.baml", keys)
        Assert.Contains("item.baml", keys)
    End Sub

    <Fact>
    Public Sub EveryPictureThatAPackUriNamesIsBuiltIn()
        Dim keys = WpfResourceKeys()
        Dim pictures As New List(Of String)
        For Each source In Directory.GetFiles(SourceFolder, "*.xaml*")
            For Each found As Match In Regex.Matches(File.ReadAllText(source), "/DriveMeter;component/([^""]+\.png)")
                pictures.Add(found.Groups(1).Value)
            Next
        Next
        Assert.NotEmpty(pictures)
        For Each picture In pictures
            Assert.Contains(picture.ToLowerInvariant(), keys)
        Next
    End Sub

    <Fact>
    Public Sub EnglishLocaleHoldsTheStringsThatMainFormats()
        Dim x As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Dim locale = XDocument.Load(Path.Combine(OutputFolder, "Localization", "English.locale.xaml"))
        Dim strings = locale.Root.Elements().ToDictionary(Function(element) element.Attribute(x + "Key").Value, Function(element) element.Value)
        ' AddItem and Timer_Tick pass the drive letter, then free and total GB rounded to two decimals.
        Assert.Contains("C:", String.Format(strings("LocalDrive"), "C:"))
        Dim size = String.Format(strings("Size"), 120.5, 465.76)
        Assert.Contains(120.5.ToString(), size)
        Assert.Contains(465.76.ToString(), size)
    End Sub

End Class
