/*
 * Reads optional core features and encrypted license values through the extended-property
 * interface of the shared controller in Globals. The statistics flag is checked against the core
 * configuration once and then cached. A license value is read by first setting the parameter name,
 * then fetching the value bytes. The bytes are decrypted with a key built from the connection
 * handle and the machine name, and handle-dependent padding is cut from the result.
 */
using Zendelor.DCore.Interop;
using System;

namespace BRAROZO.X4D.Import.Common
{
  public class Statistics
  {
    private static bool checkedFeature = false;
    private static bool StatisticEnabled = false;

    /// <summary>
    /// Prft ob die Coreversion das Feature untersttzt
    /// </summary>
    public static bool useStatisticsFeature
    {
      get
      {
        if (checkedFeature)
        {
          return StatisticEnabled;
        }
        else
        {
          // The flag is set before the controller check, so a missing controller on the first call
          // makes every later call return false as well.
          checkedFeature = true;
          if (Globals.mController == null)
            return false;
          if (Globals.mController.Config.SupportsFeature(ECoreFeature.eCore_StatCount))
          {
            StatisticEnabled = true;
            return true;
          }
          else
            return false;
        }
      }
    }
  }
  public class License
  {
    /// <summary>
    /// Relies on call order: the name set first selects which value the following get returns.
    /// </summary>
    internal bool LicenseParameterExists(string ParamName)
    {
      SetExtendedProperty(csSetLcValueName, ParamName);
      byte[] z = (byte[])GetExtendedProperty(csGetLcValue);
      return z != null;
    }

    /// <summary>
    /// Any failure, a missing value or a non-byte[] value yields "", never null.
    /// </summary>
    internal string GetLicenseParameterValue(string ParamName)
    {
      try
      {
        SetExtendedProperty(csSetLcValueName, ParamName);
        object z = GetExtendedProperty(csGetLcValue);
        if (z == null) return "";
        if (z.GetType() == typeof(byte[]))
        {
          string pwd;
          var handle = (int) GetExtendedProperty("ConnectionHandle");
          pwd = handle.ToString();
          string machine = Environment.MachineName;

          // Example: handle 10 on machine "PC1" gives "10pc1", reversed to "1cp01".
          string key = pwd + machine.ToLower();
          key = Microsoft.VisualBasic.Strings.StrReverse(key);

          string A = Decrypt(key, (byte[])z, false);

          // Example: handle 10 gives start 10%7+7 = 10 and end 14%7+7 = 7, so the first 10 and
          // last 7 decrypted characters are dropped.
          var start = handle % 7 + 7;
          var end = (handle + 4) % 7 + 7;

          return A.Substring(start, A.Length - end - start);
        }
        else
          return "";
      } catch (Exception)
      {
        return "";
      }
    }

    /// <summary>
    /// "true"/"false" parse directly, an integer counts as true when greater than 0, and any other
    /// text gives false.
    /// </summary>
    public bool GetLicenseParameterAsBool(string ParamName)
    {
      string s = GetLicenseParameterValue(ParamName);
      if (string.IsNullOrEmpty(s))
        return false;

      bool b = false;
      int i = 0;
      if (!bool.TryParse(s, out b))
        if (int.TryParse(s, out i))
          b = i > 0;
      return b;
    }

    private const string csSetLcValueName = "SetLcValueName";
    private const string csGetLcValue = "GetLcValue";

    private object ExtendedProperty(string Name)
    {
      return Globals.mController.Connector.get_ExtendedProperty(Name);
    }
    private void SetExtendedProperty(string Name, object Value)
    {
      Globals.mController.set_ExtendedProperty(Name, Value);
    }
    private object GetExtendedProperty(string Name)
    {
      return Globals.mController.get_ExtendedProperty(Name);
    }
    /// <summary>
    /// Turns a hex string into bytes, then into Windows-1252 text. An odd trailing digit is padded
    /// with '0': "ABC" gives 0xAB, 0xC0. Unparsable pairs are skipped, which leaves zero bytes at
    /// the end of the array.
    /// </summary>
    private string pack(string packtype, string datastring)
    {
      int i, j;
      int len;
      int MaxByteArrayLength;
      byte[] RetArray;
      char[] char2 = new char[2];

      len = datastring.Length;
      MaxByteArrayLength = (len / 2) + (len % 2);
      RetArray = new byte[MaxByteArrayLength];
      //For storing the 2 digit hex value 

      i = 0;
      j = 0;
      for (i = 0; i < len; i += 2) // skip by 2 ...
      {
        char2[0] = datastring[i]; ;
        if ((len - i) == 1)
        {
          char2[1] = '0';
        }
        else
        {
          char2[1] = datastring[i + 1];
        }

        string pair = new string(char2, 0, 2);
        try
        {
          RetArray[j] = byte.Parse(pair, System.Globalization.NumberStyles.HexNumber);
          j += 1;
        }
        catch
        {
        }
      }
      return System.Text.Encoding.GetEncoding(1252).GetString(RetArray);
    }

    /// <summary>
    /// Returns the single Windows-1252 byte for the character.
    /// </summary>
    private int ord(char ch)
    {
      return Convert.ToByte(System.Text.Encoding.GetEncoding(1252).GetBytes(ch.ToString()).GetValue(0));
    }

    /// <summary>
    /// RC4 stream cipher. It XORs the keystream into cipher in place, so the caller's array is
    /// overwritten.
    /// </summary>
    private string Encrypt(string pwd, byte[] cipher, bool ispwdHex)
    {
      if (ispwdHex)
      {
        pwd = pack("H*", pwd);
      }

      int j, k, t, x, y;
      int pwd_length = pwd.Length;
      int cipher_length = cipher.Length;
      int[] pwd_array = new int[256];
      int[] sbox = new int[256];

      // Repeats the password cyclically across all 256 key slots.
      for (k = 0; k <= 255; k++)
      {
        pwd_array[k] = ord(pwd[k % pwd_length]);
        sbox[k] = k;
      }

      j = 0;
      for (k = 0; k <= 255; k++)
      {
        j = (j + sbox[k] + pwd_array[k]) % 256;
        t = sbox[k];
        sbox[k] = sbox[j];
        sbox[j] = t;
      }

      x = 0;
      j = 0;
      for (k = 0; k <= (cipher_length - 1); k++)
      {
        x = (x + 1) % 256;
        j = (j + sbox[x]) % 256;
        t = sbox[x];
        sbox[x] = sbox[j];
        sbox[j] = t;
        y = sbox[(sbox[x] + sbox[j]) % 256];
        cipher[k] = Convert.ToByte(cipher[k] ^ y);
      }

      return System.Text.Encoding.GetEncoding(1252).GetString(cipher);
    }
    /// <summary>
    /// XOR with the same keystream is its own inverse, so decrypting is the same operation as
    /// encrypting.
    /// </summary>
    private string Decrypt(string pwd, byte[] cipher, bool ispwdHex)
    {
      return Encrypt(pwd, cipher, ispwdHex);
    }
  }
}
