' Stand-in for System.Diagnostics.Process.Start(url): Mono's shell execute fails here to hand a URL
' to the desktop's URL opener ("Cannot find the specified file"), so this hands it to the opener,
' xdg-open, itself.
Public Class Process
    Public Shared Function Start(ByVal url As String) As System.Diagnostics.Process
        Return System.Diagnostics.Process.Start(New ProcessStartInfo("xdg-open", """" & url & """") With {.UseShellExecute = False})
    End Function
End Class
