/*
 * Holds one Descricao text, a plain data item with no behaviour.
 */
namespace EvveTia.Classes.Notas.NFE {
    public class CCeItens {
        public string Descricao { get; set; }
    }
}
