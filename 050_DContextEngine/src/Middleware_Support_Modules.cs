/*
 * Provides a dictionary whose Keys and Values return array snapshots, and an RC4 stream cipher
 * that XORs a byte buffer in place with a keystream derived from a password. Decrypt reuses
 * Encrypt because applying the same keystream twice restores the input.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Zendelor.DCore.Interop;
using DCore = Zendelor.DCore;
using Zendelor.DRID.Interop;
using DRID = Zendelor.DRID;
using BRAROZO.X4D.Context;
using BRAROZO.X4D.CAT;
using System.Security.Cryptography;

using System.Collections.Generic;

class CDictionary<KEYTYPE, VALUETYPE> : Dictionary<KEYTYPE, VALUETYPE>
{
    public CDictionary() : base() {}

    /// <summary>
    /// Hides the base Keys collection with a fresh array copy, so callers can change the dictionary
    /// while looping over the result. The catch rethrows the original exception unchanged.
    /// </summary>
    public new KEYTYPE[] Keys 
    { 
        get 
        {
            try
            {
                KEYTYPE[] RetVal = new KEYTYPE[base.Keys.Count];
                base.Keys.CopyTo(RetVal, 0);
                return RetVal; ;
            }
            catch (Exception e)
            {
                String _st = e.StackTrace;
                throw;
            }            
        } 
    }

    /// <summary>
    /// Same array snapshot as Keys, for the values, in the same order as Keys.
    /// </summary>
    public new VALUETYPE[] Values
    {
        get
        {
            try
            {
                VALUETYPE[] RetVal = new VALUETYPE[base.Values.Count];
                base.Values.CopyTo(RetVal, 0);
                return RetVal;
            }
            catch (Exception e)
            {
                String _st = e.StackTrace;
                throw;
            }
        }
    }
}

static class modRC4
{
    private static void encrypt(byte[] pwd, byte[] cipher)
    {
        int a, i, j, k;
        byte tmp;
        int[] key, box;
        int pwd_length = pwd.Length;
        int cipher_length = cipher.Length;

        key = new int[256];
        box = new int[256];

        // Key scheduling repeats the password bytes to fill 256 slots, so an empty password throws
        // DivideByZeroException here.
        for (i = 0; i < 256; i++)
        {
            key[i] = pwd[(i % pwd_length)];
            box[i] = i;
        }
        for (j = i = 0; i < 256; i++)
        {
            j = (j + box[i] + key[i]) % 256;
            tmp = (byte)box[i];
            box[i] = box[j];
            box[j] = tmp;
        }
        // Keystream generation overwrites cipher in place, so the caller's array holds the result
        // after return.
        for (a = j = i = 0; i < cipher_length; i++)
        {
            a = ((a + 1) % 256);
            j = (j + box[a]) % 256;

            tmp = (byte)box[a];
            box[a] = box[j];
            box[j] = tmp;
            k = box[((box[a] + box[j]) % 256)];
            cipher[i] = (byte)(cipher[i] ^ k);
        }
    }

    /// <summary>
    /// The password is read as UTF-8 bytes, and the XORed buffer is decoded back as UTF-8 text.
    /// </summary>
    public static string Encrypt(string pwd, byte[] cipher)
    {
        encrypt(Encoding.UTF8.GetBytes(pwd), cipher);
        return Encoding.UTF8.GetString(cipher);
    }

    public static string Decrypt(string pwd, byte[] cipher)
    {
        return Encrypt(pwd, cipher);
    }
}
