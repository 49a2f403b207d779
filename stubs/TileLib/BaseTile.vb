' Stand-in for the tile host's library (TileLib), which can't be had here: only the members that
' DriveMeter calls. The host creates a tile's BaseTile, shows the control that Load returns and
' calls Unload and ChangeLocale.

Namespace TileLib

    Public MustInherit Class BaseTile

        Public MustOverride Function Load() As System.Windows.Controls.UserControl

        Public Overridable Sub Unload()
        End Sub

        Public Overridable Sub ChangeLocale(ByVal locale As String)
        End Sub

    End Class

End Namespace
