/*
 * Converts loosely typed values and reads license counters from the connected controller.
 * GetLicense builds a key from the connection handle and the machine name. It asks the controller
 * for an encrypted, comma-separated list of license names. For each name it sets the name, reads
 * that name's encrypted value, decrypts it with the nested RC4 class, strips padding whose lengths
 * depend on the handle, and parses the rest as an integer. RC4 works on code page 1252 text and
 * XORs its keystream into the byte array it is given.
 */
using Zendelor.DCore.Interop;
using System;
using System.Collections.Generic;
using System.Text;

namespace BRAROZO.X4D.WebVerify.Core.Common
{
    public class Utils
    {
        /// <summary>
        /// Returns false for null, an empty string or any type other than string or bool; a
        /// non-empty string must read "true" or "false" in any letter case, or bool.Parse throws
        /// FormatException.
        /// </summary>
        public static bool objectToBool(object obj)
        {
            bool retVal = false;
            if (obj != null)
            {

                if (obj.GetType() == typeof(string) && (!string.IsNullOrEmpty(obj.ToString())))
                {
                    retVal = bool.Parse(obj.ToString());
                }
                else if (obj.GetType() == typeof(Boolean))
                {
                    retVal = (Boolean)obj;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns 0 for null, an empty string or any type other than string or int, so a boxed
        /// long also gives 0; text that int.TryParse rejects yields 0 because TryParse sets its out
        /// value to 0 on failure.
        /// </summary>
        public static int objectToInt(object obj)
        {
            int retVal = 0;
            if (obj != null)
            {

                if (obj.GetType() == typeof(string) && (!string.IsNullOrEmpty(obj.ToString())))
                {
                    int.TryParse(obj.ToString(), out retVal);
                }
                else if (obj.GetType() == typeof(int))
                {
                    retVal = (int)obj;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns the license values from the dverify configuration.
        /// </summary>
        /// <param name="ctr">Instance of the DCore controller.</param>
        /// <returns>Returns the license values of the dverify configuration in a dictionary.</returns>
        public static Dictionary<string, Int32> GetLicense(Zendelor.DCore.Interop.Controller ctr)
        {
            Dictionary<string, Int32> returnValues = new Dictionary<string, Int32>();

            // The unboxing cast needs the property to hold a boxed int; the handle feeds both the
            // key and the padding lengths below.
            int connectionHandle = (int)ctr.ExtendedProperty["ConnectionHandle"];
            //Compute the key for the RC4 encryption/decryption. 
            //The key is composed of the client Id and the middle ware machine name.
            //Both are reversed.
            String keyString = connectionHandle.ToString() + Environment.MachineName.ToLower();

            string rsaKey = string.Empty;
            // The key is the handle digits plus the lowercased machine name, read backwards:
            // handle 42 on machine "PC1" gives "42pc1", and this loop turns it into "1cp24".
            for (int i = keyString.Length - 1; i >= 0; i--)
            {
                rsaKey += keyString[i];
            }

            //Get the license names which have to be requested at the middle ware server.
            object extendedPropertyResult = ctr.ExtendedProperty["GetLcValueList"];
            // Anything other than an array, including null, leaves the returned dictionary empty.
            if (extendedPropertyResult != null && extendedPropertyResult.GetType().IsArray)
            {
                byte[] cipherValues = (Byte[])extendedPropertyResult;

                //Decrypt the value with RC4.
                String cipher = Utils.RC4.Decrypt(rsaKey, cipherValues, false);

                // Empty entries are dropped, so "a,,b," yields the two names "a" and "b".
                string[] licenseNames = cipher.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                
                //Get the licenses.
                foreach (string name in licenseNames)
                {
                    // Each value is requested by writing its name to SetLcValueName and then
                    // reading GetLcValue, so these two steps must stay in this order.
                    ctr.ExtendedProperty["SetLcValueName"] = name;
                    extendedPropertyResult = ctr.ExtendedProperty["GetLcValue"];
                    if (extendedPropertyResult != null && extendedPropertyResult.GetType().IsArray)
                    {
                        cipherValues = (Byte[])extendedPropertyResult;

                        //Decrypt the value with RC4.
                        cipher = Utils.RC4.Decrypt(rsaKey, cipherValues, false);
                        //Fit the trash
                        cipher = cipher.Substring((connectionHandle % 7) + 7);
                        // Handle 42 strips 42%7+7 = 7 leading characters and (46%7)+7 = 11
                        // trailing ones, so the decrypted text must be at least 18 characters, or
                        // Substring throws ArgumentOutOfRangeException outside the try.
                        cipher = cipher.Substring(0, cipher.Length - (((connectionHandle + 4) % 7) + 7));

                        try
                        {
                            // A value that is not an integer, or a name already added
                            // (Dictionary.Add throws on a duplicate key), is skipped without
                            // notice.
                            returnValues.Add(name, Convert.ToInt32(cipher));
                        }
                        catch (Exception)
                        { }
                    }
                }
            }
            return returnValues;
        }

        #region RC4
        
        /// <summary>
        /// The same keystream XOR both encrypts and decrypts, and it overwrites the byte array
        /// passed in.
        /// </summary>
        public class RC4
        {
			/// <summary>
			/// Maps a char to its single code page 1252 byte value, in the range 0 to 255.
			/// </summary>
			private static int ord(char ch) { 

				Encoding ascii = Encoding.GetEncoding(1252);  
				byte[] stringInByteArray = ascii.GetBytes(ch + ""); 				
				return stringInByteArray[0];
			
			}

			/// <summary>
			/// Inverse of ord: the byte cast keeps only the low 8 bits of i, which are then read as
			/// a code page 1252 character.
			/// </summary>
			private static char chr(int i) { 
				
				Encoding ascii = Encoding.GetEncoding(1252);
				byte[] encodedBytes = new byte[1]; 
				encodedBytes[0] = (byte)i; 				
				
				return ascii.GetString(encodedBytes)[0];
				
			}

			/// <summary>
			/// Turns a hex string into code page 1252 text, two digits per byte; an odd-length
			/// string gets '0' after its last digit, so "abc" becomes bytes 0xAB and 0xC0.
			/// </summary>
			private static String pack(String packtype, String datastring) { 	    	  
	        
				int index, counter, sndstrlen, retbytelen;
				// How long is the string?
				sndstrlen = datastring.Length;
				// How long is the returned byte array ?
				retbytelen = (sndstrlen/2) + (sndstrlen%2);
				// Let's create that byte array
				byte[] retbyteray = new byte [retbytelen];
				// Let's fill it
				char[] string2pack = new char[2];
				for (index = counter = 0; index < sndstrlen; index += 2) {
					// Let's fill the string we'll "hex"
					string2pack[0] = datastring[index]; 
					if (((int)(sndstrlen)) - index == 1) {
						string2pack[1] = '0'; 
					} 
					else {
						string2pack[1] = datastring[index + 1]; 
					}
					// Let's convert it
					String packed = new String (string2pack, 0, 2);
					try {
						// counter++ is evaluated before byte.Parse runs, so a pair that is not
						// valid hex still advances counter and leaves a zero byte in its slot.
						retbyteray[counter++] = byte.Parse (packed, System.Globalization.NumberStyles.HexNumber); 
					} 
					catch {
					}
				}
				
				Encoding ascii = Encoding.GetEncoding(1252);  
				
				return ascii.GetString(retbyteray);
			}

			/// <summary>
			/// Writes each code page 1252 byte as two lowercase hex digits, so "A" gives "41".
			/// </summary>
			public static String bin2hex(String bindata)
			{
				Encoding ascii = Encoding.GetEncoding(1252);
				byte[] retbyteray = ascii.GetBytes(bindata); 
				String hexresult = "";	            
				for (int i = 0; i < retbyteray.Length; i++) { 
					hexresult = hexresult + retbyteray[i].ToString("x2"); 
				}	    
	        
				return hexresult;
			}

			public static string Encrypt(string pwd, Byte[] cipher, Boolean ispwdHex) { 
 
				// A hex key is packed into characters first, so "4142" is used as the key "AB".
				if(ispwdHex) 
					pwd = pack("H*",pwd); 

				int[] S = new int[256]; 
				int[] T = new int[256]; 

				int i,j,keylen, dataLen,result,a,b,c; 

				keylen = pwd.Length; 
				dataLen = cipher.Length; 

				for(i=0; i<256 ; i++) 
				{			 
					// T repeats the key across all 256 slots; an empty key throws
					// DivideByZeroException here.
					T[i] = ord(pwd[((i%keylen))]); 
					S[i] = i; 
				}	 

				j=i=0; 
				for(;i<256;i++) 
				{ 
					// Key-driven swaps shuffle S while keeping it a permutation of 0 to 255.
					j = (j + S[i] + T[i]) % 256; 
       
					c = S[i]; 
					S[i] = S[j]; 
					S[j] = c; 
				} 	 

				i=j=a=0;
				for(;i<dataLen;i++) 
				{ 
					// For each data byte, a and j advance, two S entries swap, and the S entry
					// they select is the keystream byte.
					a = (a+1)%256; 
					j = (j + S[a] )%256; 
					c=S[a]; 
					S[a]=S[j]; 
					S[j]=c;        
					result = S[(S[a]+S[j])%256];	        
	        
					// The result is written back into the caller's array, so the input bytes are
					// gone after the call.
					cipher[i]=(Byte)(cipher[i] ^ result); 
				}  

				Encoding ascii = Encoding.GetEncoding(1252); 
	        
				return ascii.GetString(cipher);

			} 

			/// <summary>
			/// XOR with the same keystream undoes itself, so decrypting is the same operation as
			/// Encrypt.
			/// </summary>
			public static String Decrypt(String pwd, Byte[] cipher, Boolean ispwdHex) { 
				return (Encrypt(pwd,cipher,ispwdHex)); 
			} 

        }
        #endregion //RC4
    }
}
