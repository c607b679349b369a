' Holds the license state shared by all XRechnung instances and sets it up from a key. DoInit,
' called from the constructors, decides whether the process runs as demo, standard or full
' version, shows the trial notice in demo mode and sets the position limit. CheckKey tests a
' numeric key against divisibility and check-digit rules. InitMap fills the lookup collections on
' modBasic, building each one only if it does not exist yet. Because every flag here is Shared,
' each later DoInit call changes the state seen by all instances.
Partial Public Class XRechnung
#Region "  I n t e r n   -   D e f i n i t i o n e n   "

  ' I n t e r n   -   D e f i n i t i o n e n 
  Shared bInit As Boolean = False               ' XRechnung wurde initialisiert
  ''' <summary>
  ''' The flags below start in the demo state, so a process that never passes a valid key stays in
  ''' demo mode.
  ''' </summary>
  Shared IsProVersion As Boolean = True         ' Ermittelt, ob Pro Version freigeschalten worden ist.
  Shared IsDemoVersion As Boolean = True        ' Ermittelt, ob Demo-Version vorliegt
  Shared _NoLicense As Boolean = True            ' Keine Lizenz

  ''' <summary>
  ''' Shown as the amount limit in the trial notice.
  ''' </summary>
  Shared _MaxRechSumme As Double = 250        ' max. Rechnungssumme der XRechnung
  ''' <summary>
  ''' Position limit. DoInit sets it to 5 in demo mode and to 0 otherwise, and the comment there
  ''' marks 0 as meaning all positions.
  ''' </summary>
  Shared _MaxRechPos As Integer = 5           ' max. Anzahl der Rechnungspositionen pro Rechnung

  ''' <summary>
  ''' InitMap - Mapping-Tabelle initialisieren
  ''' </summary>
  Private Sub InitMap()
    ' Each collection uses the code as the Collection key and the German description as the item,
    ' so a lookup by code returns the text. Collection.Add throws on a duplicate key, which is why
    ' each table is filled only while it is still Nothing.
    If IsNothing(modBasic.MapRechTyp) Then
      ' Rechnungstyp - Mapping
      modBasic.MapRechTyp = New Collection
      modBasic.MapRechTyp.Add("Teilrechnung", "326")
      modBasic.MapRechTyp.Add("Rechnung", "380")
      modBasic.MapRechTyp.Add("Gutschrift", "381")
      modBasic.MapRechTyp.Add("Rechnungskorrektur", "384")
      modBasic.MapRechTyp.Add("Selbstfakturierte Rechnung", "389")
      modBasic.MapRechTyp.Add("Teilrechnung Bauleistungen", "875")
      modBasic.MapRechTyp.Add("Teilschlussrechnung Bauleistungen", "876")
      modBasic.MapRechTyp.Add("Schlussrechnung Bauleistungen", "877")
    End If

    If IsNothing(modBasic.MapRegelung) Then
      ' Umsatzsteuer-Regelung
      modBasic.MapRegelung = New Collection
      modBasic.MapRegelung.Add("Kein Ausweis von Umsatzsteuer, da Kleinunternehmer gemäß §19 UStG.", "E")
    End If

    If IsNothing(modBasic.MapEinheit) Then
      ' Mengeneinheiten
      modBasic.MapEinheit = New Collection
      modBasic.MapEinheit.Add("ME", "C62")
      modBasic.MapEinheit.Add("Std.", "HUR")
      modBasic.MapEinheit.Add("Tag", "DAY")
      modBasic.MapEinheit.Add("Wch.", "WEE")
      modBasic.MapEinheit.Add("g", "GRM")
      modBasic.MapEinheit.Add("kg", "KGM")
      modBasic.MapEinheit.Add("mg", "MGM")
      modBasic.MapEinheit.Add("T", "TNE")
      modBasic.MapEinheit.Add("Ltr.", "LTR")
      modBasic.MapEinheit.Add("m²", "MTK")
      modBasic.MapEinheit.Add("m³", "MTQ")
      modBasic.MapEinheit.Add("m", "MTR")
      modBasic.MapEinheit.Add("km", "KMT")
      modBasic.MapEinheit.Add("kWh", "KWH")
      modBasic.MapEinheit.Add("Ha.", "H18")
      modBasic.MapEinheit.Add("Pausch.", "LS")
      modBasic.MapEinheit.Add("min.", "MIN")
      modBasic.MapEinheit.Add("mm", "MMT")
      modBasic.MapEinheit.Add("mm²", "MMK")
      modBasic.MapEinheit.Add("cm", "CMT")
      modBasic.MapEinheit.Add("Pck.", "XPK")
      modBasic.MapEinheit.Add("Stck.", "H87")
    End If

    If IsNothing(modBasic.MapSteuerKat) Then
      ' Steuerkategorie
      modBasic.MapSteuerKat = New Collection
      modBasic.MapSteuerKat.Add("Standard Rate", "S")
      modBasic.MapSteuerKat.Add("Nach dem Nullsatz zu versteuernde Waren", "Z")
      modBasic.MapSteuerKat.Add("Steuerbefreit", "E")
      modBasic.MapSteuerKat.Add("Umkehrung der Steuerschuld", "AE")
      modBasic.MapSteuerKat.Add("Umsatzsteuerbefreit für innergemeinschaftliche Warenlieferungen", "K")
      modBasic.MapSteuerKat.Add("Freier Ausfuhrartikel, Steuer nicht erhoben", "G")
      modBasic.MapSteuerKat.Add("Dienstleistungen außerhalb des Steueranwendungsbereichs", "O")
      modBasic.MapSteuerKat.Add("Allgemeine indirekte Steuer der kanarischen Inseln", "L")
      modBasic.MapSteuerKat.Add("IPSI (Steuer für Ceuta/Melilla)", "M")
    End If

    If IsNothing(modBasic.MapExtension) Then
      ' Contenttype
      modBasic.MapExtension = New Collection
      modBasic.MapExtension.Add("application/pdf", "pdf")
      modBasic.MapExtension.Add("image/png", "png")
      modBasic.MapExtension.Add("image/jpeg", "jpg")
      ' Both jpg and jpeg map to the same content type; items may repeat, but keys must be unique.
      modBasic.MapExtension.Add("image/jpeg", "jpeg")
      modBasic.MapExtension.Add("text/csv", "csv")
      ' xls and xlsx both map to the same content type.
      modBasic.MapExtension.Add("application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", "xls")
      modBasic.MapExtension.Add("application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", "xlsx")
      modBasic.MapExtension.Add("application/vnd.oasis.opendocument.spreadsheet", "ods")
    End If

    If IsNothing(modBasic.MapZahlCode) Then
      ' Zahlungscode
      modBasic.MapZahlCode = New Collection
      modBasic.MapZahlCode.Add("Barzahlung", "10")
      modBasic.MapZahlCode.Add("Credit Transfer (Überweisung)", "30")
      modBasic.MapZahlCode.Add("Debit Transfer (Lastschrift)", "31")
      modBasic.MapZahlCode.Add("Zahlung auf Bankkonto", "42")
      modBasic.MapZahlCode.Add("Bankkarte", "48")
      modBasic.MapZahlCode.Add("Kreditkarte", "54")
      modBasic.MapZahlCode.Add("Debitkarte", "55")
      modBasic.MapZahlCode.Add("Bankgiro", "56")
      modBasic.MapZahlCode.Add("Dauerauftrag", "57")
      modBasic.MapZahlCode.Add("SEPA-Überweisung", "58")
      modBasic.MapZahlCode.Add("SEPA-Lastschrift", "59")
      modBasic.MapZahlCode.Add("Online-Zahlung", "68")
    End If

  End Sub

  ''' <summary>
  ''' Shows a modal message box that blocks until the user dismisses it. It reads _MaxRechPos before
  ''' DoInit assigns it, so it shows the value held at that moment, which is 5 at start.
  ''' </summary>
  Private Shared Sub ShowLicenseMsg()
    MsgBox("renvefen.XRechnung(.NET) 3.0 - Unregistrierte Testversion!" & vbNewLine &
           "Erstellen von XRechnungen für den elektronischen Rechnungsaustausch" & vbNewLine & vbNewLine &
           "Einschränkungen dieser Testversion:" & vbNewLine &
           "  - max. " & _MaxRechPos & " Rechnungspositionen" & vbNewLine &
           "  - Rechnungsendbetrag max. " & _MaxRechSumme & ",- EUR" & vbNewLine &
           "  - Name/Anschrift des Rechnungsstellers" & vbNewLine &
           "    werden nicht übernommen" & vbNewLine & vbNewLine &
           "Copyright ©2024-" & Year(Now()).ToString & " Max Mustermann" & vbNewLine & vbNewLine &
           "Unregistrierten Testversion von renvefen.XRechnung für .NET" & vbNewLine &
           "Um die Komponente dauerhaft einsetzen zu können, müssen Sie eine Lizenz erwerben!" & vbNewLine & vbNewLine &
           "Weitere Infos unter: http://www.vendor.example",
           MsgBoxStyle.Exclamation, "renvefen.XRechnung Testversion")

  End Sub

  Private Shared Sub ShowOutOfDateMsg()

  End Sub


  ''' <summary>
  ''' An empty key leaves every license flag as it is and only refreshes the notice, the position
  ''' limit and bInit.
  ''' </summary>
  Private Sub DoInit(Key As String)
    Dim bOK As Boolean
    If Not String.IsNullOrEmpty(Key) Then
      ' The literal key "DEMO" sets bOK, so _NoLicense becomes False, yet IsDemoVersion stays
      ' True, so the notice and the 5-position limit still apply.
      If Key = "DEMO" Then
        IsProVersion = True
        IsDemoVersion = True
        bOK = True
      Else
        ' The same key format is tested with two parameter sets: the first one marks the full
        ' version and the second the standard version.
        If CheckKey(Key, 3, 8, 2) Then
          bOK = True              ' Vollversion 
          IsProVersion = True
        ElseIf CheckKey(Key, 2, 9, 7) Then
          bOK = True              ' Standard Version
          IsProVersion = False
        End If
        ' A key that passes neither check leaves IsProVersion at its previous value and switches
        ' the process to demo mode.
        IsDemoVersion = Not bOK
      End If
      _NoLicense = Not bOK
    End If

    If IsDemoVersion Then
      ' Lizenzhinweis anzeigen.
      ShowLicenseMsg()
      _MaxRechPos = 5       ' 5 Rechnungspositionen
    Else
      _MaxRechPos = 0       ' alle Rechnungspositionen
    End If

    ' Set last, so that the parameterless constructor skips DoInit from now on.
    bInit = True
  End Sub

  Friend Shared ReadOnly Property NoLicense As Boolean
    Get
      Return _NoLicense
    End Get
  End Property

  ''' <summary>
  ''' Accepts keys of at most 9 characters. The key is left-padded with zeros to 9 characters and
  ''' split into groups of 2, 3, 2 and 2 digits; for example, "123456789" gives 12, 345, 67 and 89.
  ''' The first, third and fourth groups must be divisible by Mod1, Mod2 and Mod3. The middle group
  ''' must equal the original key length followed by modBasic.Quersumme of the sum of those three
  ''' groups, padded to two digits.
  ''' </summary>
  Private Function CheckKey(sCode As String, Mod1 As Integer, Mod2 As Integer, Mod3 As Integer) As Boolean
    Dim Len0 As Integer
    Dim aKey(3) As Integer
    Len0 = sCode.Length
    ' PadLeft never shortens the string, so a key longer than 9 characters fails the length test
    ' below.
    sCode = sCode.PadLeft(9, "0"c)
    If sCode.Length = 9 AndAlso sCode <> "000000000" Then
      ' Val converts each group, so a group that does not start with digits counts as 0.
      aKey(0) = CInt(Val(sCode.Substring(0, 2)))
      aKey(1) = CInt(Val(sCode.Substring(2, 3)))
      aKey(2) = CInt(Val(sCode.Substring(5, 2)))
      aKey(3) = CInt(Val(sCode.Substring(7, 2)))
      If (aKey(0) Mod Mod1 = 0) AndAlso (aKey(2) Mod Mod2 = 0) AndAlso (aKey(3) Mod Mod3 = 0) Then
        ' Len0 is the length before padding, so the same digits give a different expected middle
        ' group depending on how many leading zeros were typed.
        If aKey(1) = Val(Len0.ToString & modBasic.Quersumme(aKey(0) + aKey(2) + aKey(3)).ToString.PadLeft(2, "0"c)) Then
          Return True
        End If
      End If
    End If
    Return False
  End Function
#End Region
End Class
