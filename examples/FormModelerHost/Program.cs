using System;
using System.IO;
using FormModeler_Dotnet;

// The modelling host's part: point the dialogs at the plug-in folder, open the settings dialog,
// and keep the user's info in dll\dllinfo.txt. Usage: FormModelerHost.exe [plugin folder]
static class Program
{
    static void Main(string[] args)
    {
        string pluginPath = args.Length > 0 ? args[0] : AppDomain.CurrentDomain.BaseDirectory;
        Directory.CreateDirectory(Path.Combine(pluginPath, "dll"));
        DotNetForm.SetPluginPath(pluginPath);
        Console.WriteLine("settings dialog: " + DotNetForm.ShowSettingForm(0));
        Console.WriteLine("settings: " + DotNetForm.GetSettings());
        DotNetForm.SaveUserInfo("user!br!" + DotNetForm.GetDeviceKey());
        Console.WriteLine("user info: " + DotNetForm.GetUserInfo());
    }
}
