// Completes the BarcodeLib fragment of this part (the enums beside it): the Barcode class and the
// TYPE enum, drawing Code 128 set C, the only symbology the callers use.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace BarcodeLib
{
    public enum TYPE { CODE128C }

    public class Barcode : IBarcode
    {
        // Bar/space widths of the Code 128 symbols 0..105 (105 = Start C); the stop symbol follows.
        private static readonly string[] Padroes = ("212222 222122 222221 121223 121322 131222 122213 122312 132212 221213 221312 231212 " +
            "112232 122132 122231 113222 123122 123221 223211 221132 221231 213212 223112 312131 311222 321122 321221 312212 " +
            "322112 322211 212123 212321 232121 111323 131123 131321 112313 132113 132311 211313 231113 231311 112133 112331 " +
            "132131 113123 113321 133121 313121 211331 231131 213113 213311 213131 311123 311321 331121 312113 312311 332111 " +
            "314111 221411 431111 111224 111422 121124 121421 141122 141221 112214 112412 122114 122411 142112 142211 241211 " +
            "221114 413111 241112 134111 111242 121142 121241 114212 124112 124211 411212 421112 421211 212141 214121 412121 " +
            "111143 111341 131141 114113 114311 411113 411311 113141 114131 311141 411131 211412 211214 211232").Split(' ');
        private const string Parada = "2331112";

        public AlignmentPositions Alignment { get; set; } = AlignmentPositions.CENTER;
        public string Encoded_Value { get; private set; } = "";
        public string RawData { get; private set; } = "";
        public List<string> Errors { get; } = new List<string>();

        /// <summary>Draws the data (an even count of digits) as a Code 128C barcode of the given size.</summary>
        public Image Encode(TYPE type, string data, Color foreColor, Color backColor, int width, int height)
        {
            RawData = data ?? "";
            if (RawData.Length == 0 || RawData.Length % 2 != 0 || !RawData.All(char.IsDigit))
                throw new ArgumentException("Code 128C needs an even number of digits.");
            var simbolos = new List<int> { 105 };
            for (int i = 0; i < RawData.Length; i += 2) simbolos.Add(int.Parse(RawData.Substring(i, 2)));
            int soma = simbolos[0];
            for (int i = 1; i < simbolos.Count; i++) soma += simbolos[i] * i;
            simbolos.Add(soma % 103);
            var larguras = string.Concat(simbolos.Select(s => Padroes[s])) + Parada;
            // Bars as 1, spaces as 0, one digit per module.
            Encoded_Value = string.Concat(larguras.Select((c, i) => new string(i % 2 == 0 ? '1' : '0', c - '0')));

            var bmp = new Bitmap(width, height);
            using (var g = Graphics.FromImage(bmp))
            using (var pincel = new SolidBrush(foreColor))
            {
                g.Clear(backColor);
                int modulo = Math.Max(1, width / Encoded_Value.Length);
                int sobra = width - modulo * Encoded_Value.Length;
                int x = Alignment == AlignmentPositions.LEFT ? 0 : Alignment == AlignmentPositions.RIGHT ? sobra : sobra / 2;
                foreach (var m in Encoded_Value)
                {
                    if (m == '1') g.FillRectangle(pincel, x, 0, modulo, height);
                    x += modulo;
                }
            }
            return bmp;
        }
    }
}
