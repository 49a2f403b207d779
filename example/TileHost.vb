' Stands in for the tile host, which can't be had here: it does the host's part and no more. It
' reads Main.GetInfo, creates the tile's BaseTile, shows the control that Load returns, passes an
' optional locale name (the first argument) to ChangeLocale and calls Unload when the window closes.
Module TileHost

    <STAThread>
    Sub Main(ByVal args As String())
        Dim application As New Application()
        Dim info = Tile.Main.GetInfo()
        Dim plugin As New Tile.BaseTile()
        Dim window As New Window With {.Title = info(0), .Icon = info(2), .Content = plugin.Load(), .SizeToContent = SizeToContent.WidthAndHeight}
        If args.Length > 0 Then plugin.ChangeLocale(args(0))
        AddHandler window.Closed, Sub() plugin.Unload()
        application.Run(window)
    End Sub

End Module
