/*
 * Starts the Windows Forms application and picks which form to open from the command line. The
 * first argument chooses Form1, Form2 or Form3, and the second is passed to that form's
 * constructor. Arguments 3 to 12 are copied into the public static parametro fields, where other
 * code can read them.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraReports.UI;

namespace MeldeVo
{
    static partial class Program
    {
        /// <summary>
        /// Each field starts as "" so that any argument not supplied on the command line keeps an
        /// empty value.
        /// </summary>
        public static string parametro1 = "";
        public static string parametro2 = "";
        public static string parametro3 = "";
        public static string parametro4 = "";
        public static string parametro5 = "";
        public static string parametro6 = "";
        public static string parametro7 = "";
        public static string parametro8 = "";
        public static string parametro9 = "";
        public static string parametro10 = "";

        /// <summary>
        /// Punto de entrada principal para la aplicación.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            try
            {
                // With no arguments, Form1 opens with an empty string.
                if (args.Length == 0)
                {
                    Application.Run(new Form1(""));
                }
                else
                {
                    // Copying stops at the first missing index, and the exception is ignored. With
                    // 5 arguments, parametro1 to parametro3 get args[2] to args[4], and the rest
                    // stay "".
                    try
                    {
                        parametro1 = args[2];
                        parametro2 = args[3];
                        parametro3 = args[4];
                        parametro4 = args[5];
                        parametro5 = args[6];
                        parametro6 = args[7];
                        parametro7 = args[8];
                        parametro8 = args[9];
                        parametro9 = args[10];
                        parametro10 = args[11];
                    }
                    catch (Exception)
                    { }

                    // With a single argument, args[1] throws and the outer handler shows the
                    // message. Any first argument other than "1", "2" or "3" opens no form, and
                    // Main returns.
                    if (args[0] == "1")
                    {
                        Application.Run(new Form1(args[1]));
                    }
                    else
                        if (args[0] == "2")
                    {
                        Application.Run(new Form2(args[1]));
                    }
                    else
                    if (args[0] == "3")
                    {
                        Application.Run(new Form3(args[1]));
                    }

                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }


    }
}
