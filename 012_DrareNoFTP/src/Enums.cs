namespace DrareNo.FTP
{
    /// <summary>The connection attribute "protocol".</summary>
    public enum Protocol { Ftp = 0, Ftps = 1, Sftp = 2 }

    /// <summary>The connection attribute "authmode": SFTP by password, by a private key file, or by a certificate's key from the user's store.</summary>
    public enum AuthenticationMode { Password = 0, Key = 1, Certificate = 2 }
}
