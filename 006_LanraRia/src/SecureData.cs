/*
 * Appends a check tag to a saved text file, reading the file whole and rewriting it in place.
 * RandomNumber supplies two random bytes, CRC16KI computes a 16-bit checksum over them and the
 * text, and ConvertHex writes each byte as two hex digits.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;
using System.Windows.Forms;

public class SecureData
{
    public SecureData()
    {
    }
    /// <summary>
    /// Returns min for an empty range; otherwise it takes four random bytes modulo max - min, so
    /// max itself is never returned: (128, 255) gives 128 to 254.
    /// </summary>
    private int RandomNumber(int min, int max)
    {
        if (max <= min)
            return min;
        byte[] buffer = new byte[4];
        using (RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider())
        {
            rng.GetBytes(buffer);
        }
        return min + (int)(BitConverter.ToUInt32(buffer, 0) % (uint)(max - min));
    }

    public void SaveAuthenticFile(string fname)
    {
        byte q1;
        byte q2;
        byte q3;
        byte q4, q5;
        ushort cksm;
        string st1;
        string supp;
        string st2;

        try
        {
            using (StreamReader sr = new StreamReader(fname)) // open the the file for read
            {
                st1 = sr.ReadToEnd();
                sr.Close();
            }
            // Generates random number between random(128, 255)
            q1 = (byte)RandomNumber(128, 255);
            q2 = (byte)RandomNumber(128, 255);
            q3 = (byte)(q2 ^ 0xA1);
            supp = " {xcheck: " + ConvertHex(q3) + ConvertHex(q1) + ConvertHex(q2);
            // Append calculated checksum to the file
            st2 = st1 + "\r\n" + supp;
            // The checksum input is q1 and q2 as single characters, then the text with the tag
            // start, then a line break.
            cksm = CRC16KI(Convert.ToString((char)q1) + Convert.ToString((char)q2) + st2 + "\r\n");
            // For example, cksm 0x1234 gives q4 0x12 and q5 0x34, written as "1234" before the
            // closing brace.
            q4 = (byte)(cksm / 256);
            q5 = (byte)(cksm % 256);
            using (StreamWriter sw = new StreamWriter(fname, false)) // open the the file for writing
            {
                sw.WriteLine(st2 + ConvertHex(q4) + ConvertHex(q5) + "}" + "\r\n");
                sw.Close();
            }
        }
        catch (System.Exception e)
        {
            MessageBox.Show("Error in saving csv file " + fname + "\n\n" + e);
        }
    }

    private ushort CRC16KI(string Buffer)
    {
        int i;
        ushort j;
        ushort Tmp;
        ushort CRC16 = 0;
        for (i = 0; i <= Buffer.Length - 1; i++)
        {
            // Each char is shifted into the high byte and XORed in. Eight shift steps then XOR a
            // constant whenever bit 15 is set, and a final constant is XORed in at the end.
            Tmp = Convert.ToUInt16(Buffer[i] << 8);
            CRC16 = Convert.ToUInt16(CRC16 ^ Tmp);
            for (j = 0; j <= 7; j++)
            {
                if (CRC16 >= 32768)
                    CRC16 = Convert.ToUInt16(((CRC16 << 1) ^ 0x1201) & 0xFFFF);
                else
                    CRC16 = Convert.ToUInt16((CRC16 << 1) & 0xFFFF);
            }
        }
        CRC16 = Convert.ToUInt16(CRC16 ^ 0x510);
        return CRC16;
    }

    private string ConvertHex(byte ByteNum)
    {
        int j;
        int i;
        // Offsets 48 and 87 map nibble values 0–9 to '0'–'9' and 10–15 to 'a'–'f'; for example,
        // 0xA7 gives "a7".
        j = ByteNum / 16;
        i = ByteNum - j * 16;
        j = Convert.ToInt32((j > 9 ? 87 : 48) + j);
        i = Convert.ToInt32((i > 9 ? 87 : 48) + i);
        char s1 = (char)j;
        char s2 = (char)i;
        return Convert.ToString(s1) + Convert.ToString(s2);
    }
}
