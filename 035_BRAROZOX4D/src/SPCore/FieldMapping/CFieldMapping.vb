' Holds string settings for field mapping. Three of them default to their own property names and
' two start empty, and every property is a plain get/set with no validation or side effects.
Namespace SPCore.FieldMapping

#Region " ----------------------------- CFieldMapping -------------------------"
  Public Class CFieldMapping


#Region " -------------------------------- Properties ---------------------------------"

    Private _MainEntityId As String = "" ' Wert der entspricht dem Inhalt des Flags, welches bei der Kalibrierung gesetzt wurde
    Public Property MainEntityId() As String
      Get
        Return _MainEntityId
      End Get
      Set(ByVal value As String)
        _MainEntityId = value
      End Set
    End Property

    ''' <summary>
    ''' Defaults to the literal CompanyCode, matching the property name, so it holds a value even
    ''' when the caller never assigns it.
    ''' </summary>
    Private _CompanyCode As String = "CompanyCode"
    Public Property CompanyCode() As String
      Get
        Return _CompanyCode
      End Get
      Set(ByVal value As String)
        _CompanyCode = value
      End Set
    End Property

    Private _ReceiverSimple As String = "" ' Code für Empfängeradresse der für die Suche verwendet wird
    Public Property ReceiverSimple() As String
      Get
        Return _ReceiverSimple
      End Get
      Set(ByVal value As String)
        _ReceiverSimple = value
      End Set
    End Property

    ' Beleg auf den sich die Werte beziehen.
    Private _Dactylogram As String = "Dactylogram"
    ''' <summary>
    ''' Dactylogram and DactylogramSafeguard likewise default to their own names; a caller sets them
    ''' only when other values are needed.
    ''' </summary>
    Public Property Dactylogram() As String
      Get
        Return _Dactylogram
      End Get
      Set(ByVal value As String)
        _Dactylogram = value
      End Set
    End Property

    Private _DactylogramSafeguard As String = "DactylogramSafeguard"
    Public Property DactylogramSafeguard() As String
      Get
        Return _DactylogramSafeguard
      End Get
      Set(ByVal value As String)
        _DactylogramSafeguard = value
      End Set
    End Property

#End Region

#Region " -------------------------------- Functions ---------------------------------"

#End Region
  End Class
#End Region
End Namespace
