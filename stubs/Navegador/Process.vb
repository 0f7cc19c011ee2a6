' Stand-in (not the real thing) for Process.Start(address), the shell's "open this page": Mono's
' own fails on Linux for an address even where a launcher exists. Compiled into BrasilCEP off
' Windows, it hands the address to the desktop's browser launcher, xdg-open, found on PATH; the
' start command puts stubs/Navegador first on PATH, whose xdg-open only records the address.
Friend Class Process
    Public Shared Function Start(ByVal Endereco As String) As System.Diagnostics.Process
        Return System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo("xdg-open", """" & Endereco & """") With {.UseShellExecute = False})
    End Function
End Class
