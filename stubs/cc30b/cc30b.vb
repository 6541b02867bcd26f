' Stand-in for cc30b.exe, the game's official patcher, which can't be had here. The updater embeds
' this program under that name and runs it in the game folder; it prints one line and exits 0.
Module cc30b
    Sub Main()
        Console.WriteLine("cc30b stand-in: the official patch is not available; CC3.exe was left as it is.")
    End Sub
End Module
