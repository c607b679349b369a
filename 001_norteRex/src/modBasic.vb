' Shared helpers for reading and writing XML as plain text, for moving dates and amounts between
' the dd.mm.yyyy / comma-decimal display form and XML forms, and for file access that reports
' failure as "" or False instead of throwing. XML values are located by string search for tags,
' not by a parser: xmlGetValue and xmlExtractBlock cut text out, and xmlGetValue passes it through
' xmlDecode and then htmlDecode, while xmlSetValue escapes in the other direction. Left, Mid,
' Right, Len, InStr, Chr, IIf, Choose, Space and IsNumeric here take precedence over the
' Microsoft.VisualBasic versions for every call made inside this module. Amounts are formatted
' through FormatValue, then FormatNumberA, then FormatNumber. The six public Collection maps are
' shared state that stays Nothing until other code assigns it.
Imports System.IO

Module modBasic
    ''' <summary>
    ''' None of these maps is created here, so IsInCollection on a map that was never assigned
    ''' throws a NullReferenceException.
    ''' </summary>
    Public MapRechTyp As Collection 'Kodierung Rechnungstyp
    Public MapRegelung As Collection 'Regelung Rechnungsposition
    Public MapEinheit As Collection 'Kodierung Mengeneinheit
    Public MapSteuerKat As Collection 'Steuerkategorie
    Public MapExtension As Collection 'Mapping von Extension auf ZUGFeRD-Extensions
    Public MapZahlCode As Collection


#Region "XML"
    ''' <summary>
    ''' Decodes numeric character references left to right; every occurrence of a found reference is
    ''' replaced at once. The variable j first holds the position of ";" and is then reused for the
    ''' character code. A "&amp;#" with no ";" after it is left as it is.
    ''' </summary>
    Public Function htmlDecode(sText As String) As String
        Dim i, j As Integer
        Dim s, sRem As String
        Dim sA As String = "&#"

        If InStr(sText, sA) > 0 Then
            ' Only the exact upper-case forms "&#xD;" and "&#xA;" match this Replace, and they are
            ' mapped before the general loop.
            sText = Replace(sText, "&#xD;", Chr(13))
            sText = Replace(sText, "&#xA;", Chr(10))
        End If

        i = 0
        Do
            i = FindString(sText, sA, i + 1)
            If i > 0 Then
                j = FindString(sText, ";", i + 1)
                If j > 0 Then
                    s = Mid(sText, i, j - i)
                    sRem = Mid(s, 3)
                    s = s & ";"
                    ' Only codes 32 to 254 become characters. 8364 is kept as the euro sign,
                    ' and any other reference is removed. Example: "&#65;" becomes "A".
                    If sRem = "8364" Then
                        sText = ReplaceString(sText, s, "€")
                    Else
                        If Left(sRem, 1) = "x" Then
                            ' A hex reference such as "x41" becomes Val("&H41") = 65, which gives
                            ' "A".
                            j = CInt(Val("&H" & Mid(sRem, 2)))
                        Else
                            j = CInt(Val(sRem))
                        End If
                        If j > 31 And j < 255 Then
                            ' Chr here is the module's ChrW wrapper, so codes 128 to 254 give the
                            ' Unicode characters of the same number. For example, "&#228;" gives
                            ' "ä".
                            sText = ReplaceString(sText, s, Chr(j))
                        Else
                            sText = ReplaceString(sText, s, "")
                            ' Nothing took the reference's place, so the search goes on at i.
                            i = i - 1
                        End If
                    End If
                End If
            End If
        Loop While i <> 0

        Return sText
    End Function

    ''' <summary>
    ''' Decodes only the named entities listed below. Any numeric references that remain are passed
    ''' to htmlDecode. Text without "&amp;" is returned untouched.
    ''' </summary>
    Public Function xmlDecode(sData As String) As String
        If Len(sData) > 0 AndAlso FindString(sData, "&") > 0 Then
            sData = ReplaceString(sData, "&quot;", Chr(34))
            sData = ReplaceString(sData, "&lt;", "<")
            sData = ReplaceString(sData, "&gt;", ">")
            sData = ReplaceString(sData, "&euro;", "€")
            sData = ReplaceString(sData, "&apos;", "'")
            sData = ReplaceString(sData, "&auml;", "ä")
            sData = ReplaceString(sData, "&Auml;", "Ä")
            sData = ReplaceString(sData, "&ouml;", "ö")
            sData = ReplaceString(sData, "&Ouml;", "Ö")
            sData = ReplaceString(sData, "&uuml;", "ü")
            sData = ReplaceString(sData, "&Uuml;", "Ü")
            sData = ReplaceString(sData, "&szlig;", "ß")
            ' "&amp;" is decoded last, so an escaped named entity such as "&amp;lt;" ends as
            ' the literal text "&lt;" and not as "<".
            sData = ReplaceString(sData, "&amp;", "&")
            If FindString(sData, "&#") > 0 Then sData = htmlDecode(sData)
        End If
        Return sData
    End Function

    Public Function xmlSetBool(Value As Boolean) As String
        Return IIf(Value, "true", "false")
    End Function

    ''' <summary>
    ''' Zero gives "0" directly. Other values use "." as the decimal mark with no grouping, and
    ''' trailing zeros are cut by default. For example, 12.50 gives "12.5" and 3.00 gives "3".
    ''' </summary>
    Public Function xmlSetWert(Value As Double, Optional decimals As Integer = 2, Optional SkipDecimals As Boolean = True) As String
        Dim sRet As String = "0"
        If Value <> 0 Then sRet = FormatValue(Value, decimals, SkipDecimals, ".", "")
        Return sRet
    End Function


    ''' <summary>
    ''' A 10-character "dd.mm.yyyy" becomes "yyyymmdd", and "yyyy-mm-dd" loses its dashes. Values of
    ''' any other length are returned unchanged.
    ''' </summary>
    Public Function xmlSetDateCII(Value As String) As String
        If Len(Value) = 10 Then
            If Mid(Value, 3, 1) = "." And Mid(Value, 6, 1) = "." Then
                Value = Right(Value, 4) & Mid(Value, 4, 2) & Left(Value, 2)
            Else
                Value = Replace(Value, "-", "")
            End If
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Only "dd.mm.yyyy" is rewritten, to "yyyy-mm-dd". Any other input is returned unchanged.
    ''' </summary>
    Public Function xmlSetDateUBL(Value As String) As String
        If Len(Value) = 10 AndAlso (Mid(Value, 3, 1) = "." And Mid(Value, 6, 1) = ".") Then
            Value = Right(Value, 4) & "-" & Mid(Value, 4, 2) & "-" & Left(Value, 2)
        End If
        Return Value
    End Function

    ''' <summary>
    ''' The value is trimmed and cut to MaxLen before escaping, so the escaped result can be longer
    ''' than MaxLen. Whitespace-only input gives "".
    ''' </summary>
    Public Function xmlSetValue(Value As String, Optional MaxLen As Integer = 0) As String
        Dim sRet As String = Trim(Value)

        If Len(sRet) > 0 Then
            If MaxLen > 0 Then sRet = Left(sRet, MaxLen)

            ' "&" must be escaped first, or the "&" of the entities added below would be escaped a
            ' second time.
            sRet = ReplaceString(sRet, "&", "&amp;")
            sRet = ReplaceString(sRet, "<", "&lt;")
            sRet = ReplaceString(sRet, ">", "&gt;")
            sRet = ReplaceString(sRet, "'", "&apos;")
            sRet = ReplaceString(sRet, Chr(34), "&quot;")

            ' CRLF is folded to CR first, so a Windows line break yields one "&#xA;" and not
            ' two.
            sRet = ReplaceString(sRet, Chr(13) & Chr(10), Chr(13))

            ' Both CR and LF end up as "&#xA;", which htmlDecode turns back into Chr(10).
            sRet = ReplaceString(sRet, Chr(13), "&#xA;")
            sRet = ReplaceString(sRet, Chr(10), "&#xA;")
        End If

        Return sRet
    End Function

    ''' <summary>
    ''' Finds the first "&lt;tag&gt;" or "&lt;tag " case-insensitively and takes the text up to the
    ''' first matching "&lt;/tag&gt;". Returns "" if either tag is missing.
    ''' </summary>
    Public Function xmlExtractBlock(sXml As String, sXmlTag As String, Optional OnlyInnerBody As Boolean = True) As String
        Dim Pos As Integer
        Dim sStartTag As String
        Dim sRet As String = ""

        Pos = FindString(sXml, "<" & sXmlTag & ">", 1, True)
        If Pos < 1 Then Pos = FindString(sXml, "<" & sXmlTag & " ", 1, True)

        If Pos > 0 Then
            sXml = Mid(sXml, Pos + 1)
            Pos = FindString(sXml, ">")
            If Pos > 0 Then
                ' Rebuilds the full opening tag, attributes included, so the block can be returned
                ' whole when OnlyInnerBody is False.
                sStartTag = "<" & Left(sXml, Pos)
                sXml = StripCrLf(Mid(sXml, Pos + 1))
                Pos = FindString(sXml, "</" & sXmlTag & ">", 1, True)
                If Pos > 0 Then
                    sRet = StripCrLf(Left(sXml, Pos - 1))
                    ' LF becomes CR, and each CR pair then becomes one CR, so a CRLF break ends as
                    ' a single CR.
                    sRet = ReplaceString(sRet, Chr(10), Chr(13))
                    sRet = ReplaceString(sRet, Chr(13) & Chr(13), Chr(13))
                    If Not OnlyInnerBody Then sRet = sStartTag & sRet & "</" & sXmlTag & ">"
                End If
            End If
        End If

        Return sRet
    End Function

    ''' <summary>
    ''' Returns the decoded text of the first matching element, or the value of one attribute of its
    ''' start tag. Lookups ignore case, and a missing tag or attribute gives "".
    ''' </summary>
    Public Function xmlGetValue(sXml As String, sXmlTag As String, Optional sXmlAttr As String = "") As String
        Dim Pos As Integer
        Dim sValue As String = ""

        sXmlTag = RTrim(sXmlTag)

        Pos = FindString(sXml, "<" & sXmlTag & ">", 1, True)
        If Pos < 1 Then Pos = FindString(sXml, "<" & sXmlTag & " ", 1, True)

        If Pos > 0 Then
            sXml = Mid(sXml, Pos + 1)
            Pos = FindString(sXml, ">")
            If Pos > 0 Then
                If Len(sXmlAttr) > 0 Then
                    If Left(sXmlAttr, 1) <> " " Then sXmlAttr = " " & sXmlAttr
                    ' The attribute search is limited to the start tag itself, so an attribute of
                    ' a child element cannot match.
                    sXml = Left(sXml, Pos - 1)
                    ' The leading space added above keeps a longer attribute name ending in the
                    ' same letters from matching.
                    Pos = FindString(sXml, sXmlAttr & "=", 1, True)
                    If Pos > 0 Then
                        sXml = Mid(sXml, Pos + Len(sXmlAttr) + 1)
                        If Left(sXml, 1) = Chr(34) Then
                            sXml = Mid(sXml, 2)
                            Pos = FindString(sXml, Chr(34))
                        ElseIf Left(sXml, 1) = "'" Then
                            sXml = Mid(sXml, 2)
                            Pos = FindString(sXml, "'")
                        Else
                            Pos = FindString(sXml, " ")
                        End If
                        If Pos > 0 Then
                            sValue = Left(sXml, Pos - 1)
                        End If
                    End If
                Else
                    sXml = Mid(sXml, Pos + 1)
                    ' sXmlTag may carry attribute text so that a specific start tag is found, but
                    ' only the name before the first space is used to find the closing tag.
                    Pos = FindString(sXmlTag, " ")
                    If Pos > 0 Then sXmlTag = Left(sXmlTag, Pos - 1)
                    Pos = FindString(sXml, "</" & sXmlTag, 1, True)
                    ' If the element has children, their raw markup is part of the value, up to
                    ' the first closing tag of this name.
                    If Pos > 0 Then sValue = Left(sXml, Pos - 1)
                End If
            End If
        End If

        If Len(sValue) > 0 Then sValue = RTrim(xmlDecode(sValue))

        Return sValue
    End Function

    ''' <summary>
    ''' Keeps at least two decimals, or as many as the input has after ".", and formats with "," as
    ''' decimal mark and "." for grouping. For example, "1234.5" gives DecPos 2. ValD reads "." as
    ''' the decimal mark whatever the culture.
    ''' </summary>
    Public Function xmlFormatBetrag(sValue As String) As String
        Dim Pos As Integer
        Dim DecPos As Integer = 2

        Pos = FindString(sValue, ".")
        If Pos > 0 Then
            DecPos = Len(Mid(sValue, Pos + 1))
        End If

        If DecPos < 2 Then DecPos = 2

        sValue = FormatValue(ValD(sValue), DecPos, False, ",", ".")

        Return sValue
    End Function

    ''' <summary>
    ''' Turns the XML date forms into dd.mm.yyyy. An 8-character value is not checked for digits,
    ''' and any other form is returned as it is.
    ''' </summary>
    Public Function xmlGetDate(sValue As String) As String
        Dim s As String = ""
        If Len(sValue) = 8 Then
            ' date = yyyymmdd
            s = Mid(sValue, 7, 2) & "." & Mid(sValue, 5, 2) & "." & Left(sValue, 4)
        ElseIf Len(sValue) = 10 And Mid(sValue, 5, 1) = "-" Then
            ' date = yyyy-mm-dd
            s = Mid(sValue, 9, 2) & "." & Mid(sValue, 6, 2) & "." & Left(sValue, 4)
        ElseIf Len(sValue) = 10 And Mid(sValue, 3, 1) = "-" Then
            ' date = dd-MM-YYYY
            s = ReplaceString(sValue, "-", ".")
        Else
            s = sValue
        End If
        Return s
    End Function

    Public Function xmlGetBool(sValue As String) As Boolean
        ' Only "true" counts, in any letter case. "1" and "" give False.
        Return (LCase(sValue) = "true")
    End Function
#End Region

#Region "Collection"
    ''' <summary>
    ''' VB Collection keys are compared without regard to case.
    ''' </summary>
    Public Function IsInCollection(oCol As Collection, sKey As String) As Boolean
        Return oCol.Contains(sKey)
    End Function

#End Region

#Region "File"
    Public Function GetFileFromPath(Filename As String) As String
        Dim p As Integer
        ' Only "\" is treated as a separator, so a path written with "/" is returned whole.
        p = InStrRev(Filename, "\")
        If p > 0 Then Filename = Mid(Filename, p + 1)
        Return Filename
    End Function

    Public Function GetFileExtension(Filename As String) As String
        Dim p As Integer
        Dim sRet As String = ""

        ' The extension is returned without its dot, taken after the last "." anywhere in the
        ' string. With no dot the result is "".
        p = InStrRev(Filename, ".")
        If p > 0 Then sRet = Mid(Filename, p + 1)

        Return sRet
    End Function

    Public Function FileToBase64(Filename As String) As String
        Dim sBuffer As String
        Try
            sBuffer = Convert.ToBase64String(System.IO.File.ReadAllBytes(Filename))
        Catch ex As Exception
            ' A missing or unreadable file gives "", the same as an empty file.
            sBuffer = ""
        End Try
        Return sBuffer
    End Function

    Public Function Base64ToFile(Filename As String, sBuffer As String) As Boolean
        Dim bRet As Boolean
        Try
            ' Invalid Base64 throws here before any file is written, and the function then returns
            ' False.
            Dim data() As Byte = Convert.FromBase64String(sBuffer)
            System.IO.File.WriteAllBytes(Filename, data)
            bRet = True
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region

#Region "Numeric"

    ''' <summary>
    ''' Takes tax out of a gross amount. For example, 119 at rate 19 gives tax 119 / 119 * 19 = 19,
    ''' so the result is 100. A zero value or a rate of 0 or less is only rounded.
    ''' </summary>
    Public Function CalcNetto(Value As Double, StSatz As Double, Optional decimals As Integer = 2) As Double
        Dim dbRet, dbSteuer As Double

        dbRet = Value
        If dbRet <> 0 AndAlso StSatz > 0 Then
            dbSteuer = fnRound(Value / (100 + StSatz) * StSatz, decimals)
            dbRet -= dbSteuer
        End If

        Return fnRound(dbRet, decimals)
    End Function

    ''' <summary>
    ''' Adds tax to a net amount. For example, 100 at rate 19 gives tax 19, so the result is 119.
    ''' The tax is rounded on its own before it is added.
    ''' </summary>
    Public Function CalcBrutto(Value As Double, StSatz As Double, Optional decimals As Integer = 2) As Double
        Dim dbRet, dbSteuer As Double

        dbRet = Value
        If Value <> 0 AndAlso StSatz > 0 Then
            dbSteuer = fnRound(Value / 100 * StSatz, decimals)
            dbRet += dbSteuer
        End If

        Return fnRound(dbRet, decimals)
    End Function

#End Region

#Region "String"

    Public Function CheckEMail(Value As String) As Boolean
        Dim Pos As Integer
        Dim bRet As Boolean = False

        If Len(Value) > 2 Then
            Pos = InStr(Value, "@")
            If Pos > 1 Then
                If InStr(Mid(Value, Pos + 1), ".") > 0 Then bRet = True
            End If
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Accepts "dd.mm.yyyy", or "yyyy-mm-dd" rewritten to that form, and returns "" if IsDate
    ''' rejects the result under the current culture or the input has any other shape.
    ''' </summary>
    Public Function SetDate(Value As String) As String
        Dim sRet As String = ""
        If Len(Trim(Value)) = 10 Then
            If Mid(Value, 3, 1) = "." And Mid(Value, 6, 1) = "." Then
                sRet = Value
            ElseIf Mid(Value, 5, 1) = "-" And Mid(Value, 8, 1) = "-" Then
                sRet = Right(Value, 2) & "." & Mid(Value, 6, 2) & "." & Left(Value, 4)
            End If
            If Len(sRet) > 0 AndAlso Not IsDate(sRet) Then sRet = ""
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' Rounds half away from zero. For example, 2.345 scales to 234.5, then 235, giving 2.35;
    ''' -2.345 gives -2.35.
    ''' </summary>
    Public Function fnRound(Value As Double, Optional decimals As Integer = 2) As Double

        Dim sgn As Integer = Math.Sign(Value)
        Value = Math.Abs(Value)
        ' Rounding to six places removes binary noise before the +0.5 floor step. For example,
        ' 1.005 * 100 is stored as 100.49999999999999, and this step makes it 100.5 so that it
        ' rounds up.
        Value = Math.Round(Value * 10 ^ decimals, 6)
        Value += 0.5
        Value = Math.Floor(Value)
        Value /= 10 ^ decimals
        Return sgn * Value

    End Function

    Public Function strD(value As Double, Optional decimals As Integer = 0) As String
        ' Grouping is turned off, and a "," decimal mark from the culture becomes ".".
        Return Replace(FormatNumber(value, decimals, TriState.False, TriState.False, TriState.False), ",", ".")
    End Function

    ''' <summary>
    ''' Unlike the VB runtime version, this throws a NullReferenceException on Nothing, because it
    ''' reads Value.Length; the same holds for Mid, Right and Len below.
    ''' </summary>
    Public Function Left(Value As String, length As Integer) As String
        If Value.Length > length Then
            Return Value.Substring(0, length)
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' startIndex is 1-based and must be at least 1. A start beyond the end gives "".
    ''' </summary>
    Public Function Mid(Value As String, startIndex As Integer) As String
        If Value.Length >= startIndex Then
            Return Value.Substring(startIndex - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' A length that runs past the end returns the rest of the string instead of throwing.
    ''' </summary>
    Public Function Mid(Value As String, startIndex As Integer, length As Integer) As String

        If Value.Length >= startIndex Then
            If Value.Length >= startIndex + length - 1 Then
                Return Value.Substring(startIndex - 1, length)
            Else
                Return Value.Substring(startIndex - 1)
            End If
        Else
            Return ""
        End If
    End Function

    Public Function Right(Value As String, length As Integer) As String
        If Value.Length >= length Then
            Return Value.Substring(Value.Length - length, length)
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Any value Convert.ToInt32 rejects, such as "12a", "1.5" or a number outside the Int32 range,
    ''' gives 0, the same as empty input.
    ''' </summary>
    Public Function ValA(Value As String) As Long
        Dim lRet As Long = 0
        If Not String.IsNullOrEmpty(Value) Then
            Try
                lRet = Convert.ToInt32(Value)
            Catch ex As Exception

            End Try
        End If
        Return lRet
    End Function

    Public Function ValD(Value As String) As Double
        ' Val reads the leading number with "." as decimal mark and stops at the first character
        ' it cannot use. For example, "12,5" gives 12.
        Return Val(Value)
    End Function

    Public Function Len(Value As String) As Integer
        Return Value.Length
    End Function

    Public Function ToIntegerValue(Value As String) As Integer
        ' CInt throws if the text cannot be converted.
        Return CInt(Value)
    End Function

    Public Function GetCharCode(Value As String) As Integer
        Return AscW(Value)
    End Function

    Public Function Chr(CharCode As Integer) As String
        ' ChrW covers the full UTF-16 range, unlike the code-page based Chr.
        Return ChrW(CharCode)
    End Function

    ''' <summary>
    ''' index is 1-based, as in VB's Choose. An index out of range returns Nothing instead of
    ''' throwing.
    ''' </summary>
    Public Function Choose(index As Integer, ParamArray Args() As Object) As Object
        Dim oRet As Object
        Try
            oRet = Args(index - 1)
        Catch ex As Exception
            oRet = Nothing
        End Try
        Return oRet
    End Function

    ''' <summary>
    ''' Positions are 1-based, and 0 means not found. IndexOf(String) compares using the current
    ''' culture.
    ''' </summary>
    Public Function InStr(Value As String, LookFor As String) As Integer
        Return Value.IndexOf(LookFor) + 1
    End Function


    Public Function InStr(StartPos As Integer, Value As String, LookFor As String) As Integer
        Return Value.IndexOf(LookFor, StartPos - 1) + 1
    End Function

    Public Function FindString(Value As String, LookFor As String) As Integer
        Return Value.IndexOf(LookFor) + 1
    End Function


    ''' <summary>
    ''' A StartPos of 0 or less searches from the beginning instead of throwing.
    ''' </summary>
    Public Function FindString(Value As String, LookFor As String, StartPos As Integer) As Integer
        If StartPos > 0 Then
            Return Value.IndexOf(LookFor, StartPos - 1) + 1
        Else
            Return Value.IndexOf(LookFor) + 1
        End If
    End Function

    ''' <summary>
    ''' Ignoring case uses ordinal comparison. The XML helpers call this overload to find tags.
    ''' </summary>
    Public Function FindString(Value As String, LookFor As String, StartPos As Integer, IgnoreCase As Boolean) As Integer
        If StartPos < 1 Then StartPos = 1
        If IgnoreCase Then
            Return Value.IndexOf(LookFor, StartPos - 1, StringComparison.OrdinalIgnoreCase) + 1
        Else
            Return Value.IndexOf(LookFor, StartPos - 1) + 1
        End If
    End Function

    ''' <summary>
    ''' FormatNumber's output is assumed to use "." for grouping and "," for decimals. "." is parked
    ''' as "#" so that swapping "," for DecimalPoint cannot mix the two marks. For example, with
    ''' ThousandPoint "," and DecimalPoint ".", "1.234,50" becomes "1,234.50".
    ''' </summary>
    Public Function FormatNumberA(Value As Double, Decimals As Integer, Optional DecimalPoint As String = ".", Optional ThousandPoint As String = "") As String
        Dim sRet As String = ""

        If Len(ThousandPoint) > 0 Then
            sRet = FormatNumber(Value, Decimals, TriState.True, TriState.False, TriState.True)
            If ThousandPoint <> "." Or DecimalPoint <> "," Then
                sRet = Replace(sRet, ".", "#")
                If DecimalPoint <> "," Then
                    sRet = Replace(sRet, ",", DecimalPoint)
                End If
                sRet = Replace(sRet, "#", ThousandPoint)
            End If
        Else
            sRet = FormatNumber(Value, Decimals, TriState.True, TriState.False, TriState.False)
            If DecimalPoint <> "," Then
                sRet = Replace(sRet, ",", DecimalPoint)
            End If
        End If
        Return sRet
    End Function

    Public Function FormatValue(Value As Double, Optional Decimals As Integer = 2, Optional skipDecimals As Boolean = False, Optional decimalPoint As String = ",", Optional thousandSep As String = ".") As String
        Dim sRet As String = ""

        sRet = FormatNumberA(Value, Decimals, decimalPoint, thousandSep)
        ' Zeros are stripped from the right, then a trailing decimal mark is stripped. For
        ' example, "2,50" becomes "2,5", and "3,00" becomes "3".
        If skipDecimals And Decimals > 0 Then
            Do While Right(sRet, 1) = "0"
                sRet = Left(sRet, Len(sRet) - 1)
            Loop
            If Right(sRet, 1) = decimalPoint Then sRet = Left(sRet, Len(sRet) - 1)
        End If

        Return sRet
    End Function

    Public Function Space(Count As Integer) As String
        Return "".PadLeft(Count, " "c)
    End Function

    ''' <summary>
    ''' A longer Expression is cut to Length. Pos 0 pads on the left and any other value pads on the
    ''' right, using only the first character of sChar. For example, FillString("42", 5, "0", 0)
    ''' gives "00042".
    ''' </summary>
    Public Function FillString(Expression As String, Length As Integer, sChar As String, Pos As Integer) As String
        Dim sRet As String

        If Expression.Length > Length Then
            sRet = Expression.Substring(0, Length)
        Else
            If Pos = 0 Then
                sRet = Expression.PadLeft(Length, CChar(sChar))
            Else
                sRet = Expression.PadRight(Length, CChar(sChar))
            End If
        End If

        Return sRet
    End Function

    Public Function IsNumeric(Value As String) As Boolean
        Dim dmyAnswer As Integer
        ' Only whole numbers in the Int32 range pass, so "1.5" gives False.
        Return Int32.TryParse(Value, dmyAnswer)
    End Function

    Public Function MakeNumeric(value As String) As String
        Dim sRet As String = ""
        ' Keeps ASCII digits only. For example, "DE12 34" gives "1234".
        For index = 0 To value.Length - 1
            If "0123456789".Contains(value.Substring(index, 1)) Then
                sRet = sRet & value.Substring(index, 1)
            End If
        Next
        Return sRet
    End Function

    ''' <summary>
    ''' Both branches are evaluated before the call, since they are ordinary arguments, and only
    ''' String results are supported.
    ''' </summary>
    Public Function IIf(Expression As Boolean, RetValTrue As String, RetValFalse As String) As String
        Dim oRet As String

        If Expression Then
            oRet = RetValTrue
        Else
            oRet = RetValFalse
        End If

        Return oRet
    End Function

    Public Function Quersumme(nSum As Integer) As Integer
        ' Digit sum: 123 gives 6. For -123, Val("-") adds 0, so the result is also 6.
        Dim sValue As String = CStr(nSum)
        Dim lSum As Integer
        For index = 0 To sValue.Length - 1
            lSum = CInt(lSum + Val(sValue.Substring(index, 1)))
        Next

        Return lSum
    End Function

    Public Function OhneNullen(value As String) As String
        ' "000" gives "".
        Return value.TrimStart("0"c)
    End Function

    Public Function ReplaceString(Value As String, LookFor As String, ReplaceWith As String) As String
        Return Replace(Value, LookFor, ReplaceWith)
    End Function

    Public Function StripCrLf(Value As String) As String
        Dim sChar As String
        Dim Cont As Boolean = False

        ' Edge spaces are removed first. The loops then peel CR, LF and space from both ends until
        ' another character, such as a tab, is reached.
        Value = Trim(Value)

        If Len(Value) > 0 Then
            Cont = False
            Do
                sChar = Left(Value, 1)
                If sChar = Chr(13) Or sChar = Chr(10) Or sChar = " " Then
                    Value = LTrim(Mid(Value, 2))
                Else
                    Cont = True
                End If
            Loop Until Cont
        End If

        If Len(Value) > 0 Then
            Cont = False
            Do
                sChar = Right(Value, 1)
                If sChar = Chr(13) Or sChar = Chr(10) Or sChar = " " Then
                    Value = RTrim(Left(Value, Len(Value) - 1))
                Else
                    Cont = True
                End If
            Loop Until Cont
        End If

        Return Value
    End Function

    Public Function QuoteString(Value As String, Optional sChar As String = "") As String
        If Len(sChar) = 0 Then sChar = Chr(34)

        Value = sChar & Value & sChar

        Return Value
    End Function

    ''' <summary>
    ''' Compares one character at a time, so an sChar longer than one character never matches.
    ''' </summary>
    Public Function TrimAll(Value As String, Optional sChar As String = " ") As String
        Do While Left(Value, 1) = sChar
            Value = Mid(Value, 2)
        Loop
        Do While Right(Value, 1) = sChar
            Value = Left(Value, Len(Value) - 1)
        Loop
        Return Value
    End Function

#End Region

#Region "Folder"
    Public Function AppendSlash(sPath As String) As String
        ' An empty path becomes "\".
        If Right(sPath, 1) <> "\" Then sPath = sPath & "\"
        Return sPath
    End Function

#End Region

#Region "FileIO"
    Public Function FileExists(sFile As String) As Boolean
        Dim bRet As Boolean = False
        Try
            bRet = File.Exists(sFile)
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Kill accepts wildcard patterns. True means only that no exception was raised.
    ''' </summary>
    Public Function KillFile(File As String) As Boolean
        Dim bRet As Boolean = False
        Try
            Kill(File)
            bRet = True
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    Public Function CopyFile(sSource As String, sDest As String) As Boolean
        Dim bRet As Boolean = True
        Try
            FileCopy(sSource, sDest)
        Catch ex As Exception
            bRet = False
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' A missing or unreadable file returns "", with no way to tell it from an empty file.
    ''' </summary>
    Public Function ReadFileA(sFile As String) As String
        Dim sText As String = ""

        Try
            If FileExists(sFile) Then
                sText = System.IO.File.ReadAllText(sFile)
            End If
        Catch ex As Exception

        End Try

        Return sText
    End Function
#End Region

End Module
