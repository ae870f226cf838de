/*
 * Lists the choices for settings: how the window scales, what happens when a phone connects or the
 * window closes, and where apps are installed.
 */
namespace RenraRix.Data.ConfigFile
{
    public enum ScaleModes
    {
        None = 0,
        ByDpi = 1,
        ImageAndFont = 2,
        Image = 3
    }

    public enum ActionOnConnect
    {
        None,
        ShowMainWindow,
        Backup
    }

    public enum ActionOnClose
    {
        Alert,
        Minimize,
        Exit
    }

    public enum AppLocation
    {
        Auto,
        Phone,
        SDCard
    }
}
