namespace PdfSharp {
  /// <summary>
  /// Identifies the messages of the library.
  /// </summary>
  internal enum PSMsgID {
    /// <summary>
    /// Numbered explicitly from 0, so each message keeps its value if members are reordered.
    /// </summary>
    SampleMessage1 = 0,
    SampleMessage2 = 1,
    NameMustStartWithSlash = 2,
    UserOrOwnerPasswordRequired = 3,
    UnexpectedToken = 4,
    UnknownEncryption = 5,
  }
}
