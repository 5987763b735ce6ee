namespace MeldeVo
{
    /// <summary>Report window for start code "3": the same window as Form1.</summary>
    public partial class Form3 : Form1
    {
        public Form3(string caminho) : base(caminho)
        {
        }
    }
}
