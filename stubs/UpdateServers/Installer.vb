' Stand-in for the update installer (atualizacynevex?.exe) that the update servers hold and CheckUpdate downloads and
' starts: it appends the time and the path it was started as to installer.log in that path's folder.
Module Installer
    Sub Main()
        Dim exe = Reflection.Assembly.GetExecutingAssembly().Location
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(exe), "installer.log"), Now.ToString("s") & " " & exe & vbLf)
    End Sub
End Module
