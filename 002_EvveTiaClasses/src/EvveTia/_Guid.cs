/*
 * Builds a new random Guid whose last six bytes are overwritten with the current date and time.
 * Bytes 10–11 receive the low two bytes of the day count since 1900-01-01. Bytes 12–15 receive the
 * low four bytes of the time of day in milliseconds divided by 3.333333. For example, noon gives
 * 43,200,000 / 3.333333, truncated to 12,960,001.
 */
using System;
using System.Windows.Forms;

namespace EvveTia
{
    public static class _Guid
    {
        public static Guid OidGuid()
        {
            Byte[] guidBytes = Guid.NewGuid().ToByteArray();
            DateTime dBase = new DateTime(1900, 1, 1);
            DateTime dAgora = DateTime.Now;
            TimeSpan tsDias = new TimeSpan(dAgora.Ticks - dBase.Ticks);
            TimeSpan tsHoras = dAgora.TimeOfDay;
            Byte[] bytesDias = BitConverter.GetBytes(tsDias.Days);
            Byte[] bytesHoras = BitConverter.GetBytes((Int64)(tsHoras.TotalMilliseconds / 3.333333));
            Array.Reverse(bytesDias);
            Array.Reverse(bytesHoras);
            Array.Copy(bytesDias, bytesDias.Length - 2, guidBytes, guidBytes.Length - 6, 2);
            Array.Copy(bytesHoras, bytesHoras.Length - 4, guidBytes, guidBytes.Length - 4, 4);
            return new Guid(guidBytes);
        }
    }
}
