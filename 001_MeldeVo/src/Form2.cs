namespace MeldeVo
{
    /// <summary>Report window for start code "2": the same window as Form1.</summary>
    public partial class Form2 : Form1
    {
        public Form2(string caminho) : base(caminho)
        {
        }
    }
}
