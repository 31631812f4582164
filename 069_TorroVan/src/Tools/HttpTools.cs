/*
 * Encodes a string as Base64 text of its UTF-8 bytes, and turns any failure into a plain
 * exception.
 */
using System;

namespace TorroVan.Tools
{
	/// <summary>
	/// Helpers for the HTTP based protocol.
	/// </summary>
	public class HttpTools
	{
		public static string base64Encode(string data) { 
			try {
				byte[] encData_byte = new byte[data.Length];
				// GetBytes returns a new array, so the earlier allocation sized by character count
				// is simply replaced.
				encData_byte = System.Text.Encoding.UTF8.GetBytes(data);
				string encodedData = Convert.ToBase64String(encData_byte);
				return encodedData;
			}
			catch(Exception ex){
				// A null input fails on data.Length and ends up here, and only the original
				// message is carried over.
				throw new Exception("Error in base64Encode: " + ex.Message);
			}
		}
	}
}
