/*
 * Exposes three more pictures from the same resource class, kept apart from Icones, each through a
 * forwarding get-only property.
 */
using System.Drawing;

namespace Soldaren.Imagens
{
    public static class Imagens
    {
        public static Bitmap Usuarios => Properties.Resources.Usuarios128;

        public static Bitmap GridSelected => Properties.Resources.PicGridSelected;

        public static Bitmap GridInactive => Properties.Resources.PicGridInactiveSelected;
    }
}
