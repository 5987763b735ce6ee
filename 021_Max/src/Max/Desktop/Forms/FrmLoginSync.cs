namespace Max.Desktop.Forms
{
    /// <summary>
    /// Login asked before the settings open: a user of DETNEW..Usuario and its password, checked
    /// by the library's login form; OK only when they match.
    /// </summary>
    public class FrmLoginSync : EvveTia.FrmLogin
    {
    }
}
