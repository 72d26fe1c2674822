namespace AlraDex
{
    /// <summary>The plug-in's wait form: the suite's, with its caption and description.</summary>
    public class WaitForm1 : LORVAVEX.MINETRA.WinForms.WaitForm1 { }
}
