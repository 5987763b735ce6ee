/*
 * Carries one result row of five untyped values: an index, two descriptions and two values.
 */
namespace EvveTia.Classes.Produtos { 
public class Retorno5Chaves {
        public object Index { get; set; }
        public object Descricao1 { get; set; }
        public object Descricao2 { get; set; }
        public object Valor1 { get; set; }
        public object Valor2 { get; set; }
    }
}
