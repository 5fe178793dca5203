' The one short example of XMLCfgFile.CfgReader: what a caller does with a settings file.
Imports XMLCfgFile

Module Example

    Sub Main()
        Dim file As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.xml")
        Dim cfg As New CfgReader(file)
        cfg.ConfigFileName = "Prod"
        cfg.SQLServer = "db1"
        cfg.Login = "admin"
        cfg.Password = "secret"
        cfg.UseWinAuth = False
        cfg.GraphBackColor = "Black"
        cfg.GridLineColor = "DarkGreen"
        cfg.GraphLineColor = "Lime"
        cfg.ThresholdValue = "75"
        cfg.WriteConfigFile()
        Console.WriteLine("Written to " & file & ":")
        Console.WriteLine(IO.File.ReadAllText(file))

        Dim reread As New CfgReader(file)
        Console.WriteLine("svr = " & reread.GetConfigInfo("Prod", "svr", "(none)"))
        Console.WriteLine("threshold = " & reread.GetConfigInfo("Prod", "threshold", "(none)"))
        Console.WriteLine("db, missing, with its default = " & reread.GetConfigInfo("Prod", "db", "master"))

        cfg.Password = ""
        cfg.WriteConfigFile()
        Console.WriteLine("pwd after writing an empty Password = " & New CfgReader(file).GetConfigInfo("Prod", "pwd", "(removed)"))
    End Sub

End Module
