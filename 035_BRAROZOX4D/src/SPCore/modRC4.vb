Imports System.Text

Namespace SPCore
Module modRC4
    ''' <summary>
    ''' Transforms cipher in place, so the caller's array is overwritten. s repeats the password
    ''' bytes, and key becomes a 256-entry permutation that drives an XOR keystream.
    ''' </summary>
    Private Sub encrypt_intern(ByVal pwd As Byte(), ByVal cipher As Byte())
        Dim i As Integer
        Dim j As Integer
        Dim pwd_length As Integer = pwd.Length()
        Dim cipher_length As Integer = cipher.Length()
        Dim k As Integer
        Dim s As Integer()
        Dim key As Integer()
        s = New Integer(256) {}
        key = New Integer(256) {}

        For k = 0 To 255
            s(k) = pwd(k Mod pwd_length)
            key(k) = k
        Next k

        Dim swap_byte As Integer
        j = 0

        ' Shuffles the permutation, with j mixing in each repeated password byte and wrapping at
        ' 256.
        For k = 0 To 255
            j = (j + key(k) + s(k)) Mod 256
            swap_byte = key(k)
            key(k) = key(j)
            key(j) = swap_byte
        Next k

        Dim ch As Integer
        i = 0
        j = 0

        ' Each step swaps two permutation entries and XORs one byte with the entry their sum
        ' selects.
        For k = 0 To cipher_length - 1
            i = (i + 1) Mod 256
            j = (j + key(i)) Mod 256
            swap_byte = key(i)
            key(i) = key(j)
            key(j) = swap_byte

            ch = key((key(i) + key(j)) Mod 256)
            cipher(k) = Convert.ToByte(cipher(k) Xor ch)
        Next k
    End Sub

    ''' <summary>
    ''' Returns the transformed bytes decoded as UTF-8, and cipher is left changed.
    ''' </summary>
    Public Function Encrypt(ByVal pwd As String, ByVal cipher As Byte()) As String
        encrypt_intern(Encoding.UTF8.GetBytes(pwd), cipher)
        Return Encoding.UTF8.GetString(cipher)
    End Function

    Public Function Decrypt(ByVal pwd As String, ByVal cipher As Byte()) As String
        ' Same transform, because XOR with an identical keystream undoes itself.
        Return Encrypt(pwd, cipher)
    End Function
End Module
End Namespace
