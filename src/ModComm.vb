Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI.Page
Imports System.Web.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System
Imports System.Text
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.IO.MemoryStream
Imports System.IO.BinaryReader
Imports System.IO.BinaryWriter
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse


''' <summary>
''' Provides shared helpers for the web pages. It maps numeric or text lookup codes to display
''' names, shape folder paths and CSS class names, and turns input values into DBNull or SQL literal
''' text before database calls. It binds readers, data sets and tables to list controls, and
''' reorders or reformats date strings. It encrypts strings with DES or TripleDES using keys read
''' from app settings, builds random passwords, and calls stored procedures through SQLHelper for
''' lookup values and screen rights. The module-level fields are initialised once, when the module
''' is first touched, and are shared by every request; EncryptURL rewrites the shared key field on
''' each call.
''' </summary>
Public Module ModComm
    ''' <summary>
    ''' Empty until EncryptURL fills it from the URLEncryptionKey setting; every call recomputes the
    ''' same bytes from the same setting, so concurrent callers write the same value.
    ''' </summary>
    Private key() As Byte = {}
    ''' <summary>
    ''' Eight-byte IV for EncryptURL's DES, matching the DES block size; anything decrypting
    ''' EncryptURL output needs these same bytes.
    ''' </summary>
    Private IV() As Byte = {&H37, &H67, &HF6, &H4F, &H24, &H63, &HA7, &H3}

    ''' <summary>
    ''' Eight-byte IV, the TripleDES block size, shared by Encrypt and Decrypt; ciphertext only
    ''' round-trips when both sides use this exact vector.
    ''' </summary>
    Private lbtVector() As Byte = New Byte() {&HF0, &H3, &H2D, &H1D, &H0, &H4C, &HAD, &H3B}
    ''' <summary>
    ''' Passphrase that Encrypt and Decrypt hash with MD5 to get their 16-byte TripleDES key. If the
    ''' setting is absent, Encoding.ASCII.GetBytes receives Nothing and throws, so both methods fall
    ''' into their Catch and return "".
    ''' </summary>
    Private lscryptoKey As String = ConfigurationManager.AppSettings("CryptoKey")


    ''' <summary>
    ''' The setting's text is converted implicitly to Int32 during module initialisation, so a
    ''' non-numeric value fails on the first use of any module member, not where Location is read.
    ''' </summary>
    Public Location As Int32 = ConfigurationManager.AppSettings("location")


    ''' <summary>
    ''' Named ids for two shapes; their values lie outside the 1001–1091 codes that getShapePath
    ''' matches.
    ''' </summary>
    Public Enum Shape
        Round = 1189
        Princess = 1184
    End Enum

    ''' <summary>
    ''' Returns a shape's folder name with a trailing slash, so a caller can append a file name
    ''' directly. The Integer argument is compared with string Case labels; with late conversion the
    ''' label is turned into a number, so 1039 matches "1039" and returns "Pear/". Codes without a
    ''' Case, such as 1055 and 1056, reach the empty Case Else and the function returns Nothing,
    ''' since no return type is declared.
    ''' </summary>
    Public Function getShapePath(ByVal Shape_Id As Integer)
        Select Case Shape_Id

            Case "1001"
                Return "Round Brilliant/"
            Case "1002"
                Return "Round Brilliant Combination/"
            Case "1003"
                Return "Oval/"
            Case "1004"
                Return "Oval Combination/"
            Case "1005"
                Return "Emerald/"
            Case "1006"
                Return "Emerald Combination/"
            Case "1007"
                Return "Rectangular Princess/"
            Case "1008"
                Return "Rectangular Princess Combination/"
            Case "1009"
                Return "Princess Cut/"
            Case "1010"
                Return "Princess Cut Combination/"
            Case "1011"
                Return "Trapeze/"
            Case "1012"
                Return "Trapeze Combination/"
            Case "1013"
                Return "Baguette/"
            Case "1014"
                Return "Baguette Combination/"
            Case "1015"
                Return "Square Emerald Cut/"
            Case "1016"
                Return "Square Emerald Cut Combination/"
            Case "1017"
                Return "Half Moon/"
            Case "1018"
                Return "Half Moon Combination/"
            Case "1019"
                Return "Tapered Baguette/"
            Case "1020"
                Return "Tapered Baguette Combination/"
            Case "1021"
                Return "Rectangular Step Cut/"
            Case "1022"
                Return "Rectangular Mixed Cut/"
            Case "1023"
                Return "Cut Cornered/"
            Case "1024"
                Return "Cut Cornered Combination/"
            Case "1025"
                Return "Heart/"
            Case "1026"
                Return "Heart Combination/"
            Case "1027"
                Return "Heptagonal/"
            Case "1028"
                Return "Heptagonal Combination/"
            Case "1029"
                Return "Hexagonal/"
            Case "1030"
                Return "Hexagonal Combination/"
            Case "1031"
                Return "Kite/"
            Case "1032"
                Return "Kite Combination/"
            Case "1033"
                Return "Lozenge/"
            Case "1034"
                Return "Lozenge Combination/"
            Case "1035"
                Return "Marquise/"
            Case "1036"
                Return "Marquise Combination/"
            Case "1037"
                Return "Octagonal/"
            Case "1038"
                Return "Octagonal Combination/"
            Case "1039"
                Return "Pear/"
            Case "1040"
                Return "Pear Combination/"
            Case "1041"
                Return "Pentagon/"
            Case "1042"
                Return "Pentagon Combination/"
            Case "1043"
                Return "Square/"
            Case "1044"
                Return "Square Combination/"
            Case "1045"
                Return "Radiant/"
            Case "1046"
                Return "Radiant Combination/"
            Case "1047"
                Return "Square Radiant/"
            Case "1048"
                Return "Square Radiant Combination/"
            Case "1049"
                Return "Cushion/"
            Case "1050"
                Return "Cushion Combination/"
            Case "1051"
                Return "Rectangular Cushion/"
            Case "1052"
                Return "Rectangular Cushion Combination/"
            Case "1053"
                Return "Square Cushion/"
            Case "1054"
                Return "Square Cushion Combination/"
            ' The code jumps from 1054 to 1057 here; 1055 and 1056 fall through to Case Else.
            Case "1057"
                Return "Round Cornered/"
            Case "1058"
                Return "Round Cornered Combination/"
            Case "1059"
                Return "Heptagonal Mixed Cut/"
            Case "1060"
                Return "Korloff/"
            Case "1061"
                Return "Leo Round/"
            Case "1062"
                Return "Leo Princess/"
            Case "1063"
                Return "Triangle/"
            Case "1064"
                Return "Triangle Combination/"
            Case "1065"
                Return "Square Round Cornered/"
            Case "1066"
                Return "Square Round Cornered Combination/"
            Case "1067"
                Return "Briolette/"
            Case "1068"
                Return "Budha Cut/"
            Case "1069"
                Return "Calf Head Cut/"
            Case "1070"
                Return "Criss Cut/"
            Case "1071"
                Return "Horse Head/"
            Case "1072"
                Return "Jubilee Cut/"
            Case "1073"
                Return "Lily Cut/"
            Case "1074"
                Return "Lucere/"
            Case "1075"
                Return "Old European Cut/"
            Case "1076"
                Return "Old Mine Cut/"
            Case "1077"
                Return "Tree/"
            Case "1078"
                Return "Cushion Antique Brilliant/"
            Case "1079"
                Return "Arges Diamond Cut/"
            Case "1080"
                Return "Centenaire Cut/"
            Case "1081"
                Return "Fan Rose Cut/"
            Case "1082"
                Return "Trilliant Variation Rose Cut/"
            Case "1083"
                Return "Decagonal Mixed Cut/"
            Case "1084"
                Return "Nine Sided Modified Brilliant/"
            Case "1085"
                Return "Oblong Ten-Sided Mixed Cut/"
            Case "1086"
                Return "Ten Sided Modified Brilliant/"
            Case "1087"
                Return "Twelve Sided Modified Brilliant/"
            Case "1088"
                Return "Star/"
            Case "1089"
                Return "Cut Cornered Rectangular/"
            Case "1090"
                Return "Cut Cornered Rectangular Combination/"
            Case "1091"
                Return "Shield Step Cut/"
            ' Unmatched ids end here with no Return, so the caller gets Nothing and must handle it
            ' before concatenating a path.
            Case Else

        End Select
    End Function

    ''' <summary>
    ''' Converts girdle codes 16–30 and 47 to full names. The same numbers 16–30 appear in
    ''' getClarityTabValues as abbreviations, so code 16 gives "Extremely Thin" here and "EXT.TN"
    ''' there. Matching is on the exact string, and any other code returns Nothing.
    ''' </summary>
    Public Function getGirdleLookupName(ByVal code As String)
        Select Case code

            Case "16"
                Return ("Extremely Thin")
            Case "17"
                Return ("Very Thin")
            Case "18"
                Return ("Thin")
            Case "19"
                Return ("Medium")
            Case "20"
                Return ("Slightly Thick")
            Case "21"
                Return ("Thick")
            Case "22"
                Return ("Very Thick")
            Case "23"
                Return ("Extremely Thick")
            Case "24"
                Return ("Faceted")
            Case "25"
                Return ("Polished")
            Case "26"
                Return ("Partly")
            ' Code 47 is a second code for the same "Partly" label as 26.
            Case "47"
                Return ("Partly")
            Case "27"
                Return ("Visual Hearts And Arrow")
            Case "28"
                Return ("Hearts And Arrow")
            Case "29"
                Return ("Sarine Hearts And Arrow")
            Case "30"
                Return ("Not Hearts And Arrow")
        End Select
    End Function

    ''' <summary>
    ''' Turns general lookup codes into display labels by exact string match, so "015" does not
    ''' match "15". Several codes share one label: 15 and 123 both give "None", and each block
    ''' 31–35, 36–40 and 41–45 runs Excellent, Very Good, Good, Fair, Poor. The girdle codes 16–30
    ''' are not handled here, so they return Nothing, the same as any other unlisted code.
    ''' </summary>
    Public Function getLookupName(ByVal code As String)
        Select Case code

            Case "1"
                Return ("Pointed")
            Case "2"
                Return ("Medium")
            Case "3"
                Return ("Abraded")
            Case "4"
                Return ("Chipped")
            Case "5"
                Return ("Damaged")
            Case "6"
                Return ("Very Slightly Faint")
            Case "7"
                Return ("Slightly Faint")
            Case "8"
                Return ("Medium Faint")
            Case "9"
                Return ("Large Faint")
            Case "10"
                Return ("Slightly Natural")
            Case "11"
                Return ("Medium Natural")
            Case "12"
                Return ("Large Natural")
            Case "13"
                Return ("Long")
            Case "14"
                Return ("Long Faceted")
            Case "15"
                Return ("None")
            Case "123"
                Return ("None")
            Case "124"
                Return ("Very Slight")
            Case "125"
                Return ("Slight")
            Case "126"
                Return ("Strong")
            Case "127"
                Return ("Very Strong")
            Case "31"
                Return ("Excellent")
            Case "32"
                Return ("Very Good")
            Case "33"
                Return ("Good")
            Case "34"
                Return ("Fair")
            Case "35"
                Return ("Poor")
            Case "36"
                Return ("Excellent")
            Case "37"
                Return ("Very Good")
            Case "38"
                Return ("Good")
            Case "39"
                Return ("Fair")
            Case "40"
                Return ("Poor")
            Case "41"
                Return ("Excellent")
            Case "42"
                Return ("Very Good")
            Case "43"
                Return ("Good")
            Case "44"
                Return ("Fair")
            Case "45"
                Return ("Poor")
            Case "69"
                Return ("TINGE")
            ' 70/71 and 95/96 are two separate pairs that give the same "+" and "-" labels.
            Case "70"
                Return ("+")
            Case "71"
                Return ("-")
            Case "95"
                Return ("+")
            Case "96"
                Return ("-")
            Case "121"
                Return ("NUANCE")
            Case "122"
                Return ("NATURAL COLOR")
            Case Else
        End Select


    End Function

    Public Function getFluoLookupName(ByVal id As String)
        Select Case id
        End Select
    End Function

    Public Function getFinishLookupName(ByVal id As String)
        Select Case id
        End Select
    End Function

    Public Function getColorInternal(ByVal id As String) As String
        Select Case id
            Case ""
        End Select
    End Function

    ''' <summary>
    ''' Maps the abbreviations that getClarityTabValues produces to CSS class names for the clarity
    ''' tab buttons. Only exact text matches, including spaces, dots and parentheses, return a
    ''' class; any other input returns Nothing.
    ''' </summary>
    Public Function getClarityTabClass(ByVal num As String) As String
        Select Case (num)
            Case ("POINTED")
                Return "btPointed"
            Case ("MEDIUM")
                Return "btMedium"
            Case ("ABRADED")
                Return "btAbraded"
            Case ("CHIPPED")
                Return "btChipped"
            Case ("DAMAGED")
                Return "btDamaged"
            Case ("VSF")
                Return "btVSF"
            Case ("SF")
                Return "btSF"
            Case ("MF")
                Return "btMF"
            Case ("LF")
                Return "btLF"
            Case ("S.NAT")
                Return "btSNat"
            Case ("M.NAT")
                Return "btMNat"
            Case ("L.NAT")
                Return "btLNat"
            Case ("LONG")
                Return "btLng"
            Case ("LONG FAC")
                Return "btLngFac"
            Case ("NONE")
                Return "btNone"
            Case ("EXT. TN")
                Return "btExtTn"
            Case ("VTN")
                Return "btVtn"
            Case ("TN")
                Return "btTn"
            Case ("MED")
                Return "btMed"
            Case ("SLTK")
                Return "btSLTK"
            Case ("TK")
                Return "btTK"
            Case ("VTK")
                Return "btVTK"
            Case ("EXT TK")
                Return "btETk"
            Case ("FAC")
                Return "btFac"
            Case ("POL")
                Return "btPol"
            Case ("PARTLY1")
                Return "btPartly1"
            Case ("VHA")
                Return "btVHA"
            Case ("FHA")
                Return "btFHA"
            Case ("Sarine HA")
                Return "btSrnHa"
            Case ("NOT HA")
                Return "btNHa"
            Case ("EX")
                Return "btPEx"
            Case ("VG")
                Return "btVg"
            Case ("GOOD")
                Return "btGd"
            Case ("FAIR")
                Return "btFair"
            Case ("POOR")
                Return "btPoor"
            Case ("EX IDEAL")
                Return "btExIdl"
            Case ("EX (NI)")
                Return "btExIn"
            Case ("PARTLY2")
                Return "btPartly2"

        End Select
    End Function

    ''' <summary>
    ''' Member values match the integer codes of getClarityTabValues, so
    ''' getClarityTabValues(ClarityTab.VSF) passes 6 and returns "VSF". Codes 1 and 2 have no
    ''' member. Dots and parentheses that enum names cannot hold are spelled out, for example
    ''' SDOTNAT for "S.NAT" and EX_9NI0 for "EX (NI)".
    ''' </summary>
    Public Enum ClarityTab
        ABRADED = 3
        CHIPPED = 4
        DAMAGED = 5
        VSF = 6
        SF = 7
        MF = 8
        LF = 9
        SDOTNAT = 10
        MDOTNAT = 11
        LDOTNAT = 12
        LONGS = 13
        LONGS_FAC = 14
        NONE = 15
        EXTDOTTN = 16
        VTN = 17
        TN = 18
        MED = 19
        SLTK = 20
        TK = 21
        VTK = 22
        EXT_TK = 23
        FAC = 24
        POL = 25
        PARTLY = 26
        VHA = 27
        FHA = 28
        Sarine_HA = 29
        NOT_HA = 30
        EX = 31
        VG = 32
        GOOD = 33
        FAIR = 34
        POOR = 35
        EX_IDEAL = 36
        EX_9NI0 = 37
        PARTLY1 = 38
    End Enum


    ''' <summary>
    ''' Trims leading and trailing spaces from the text before it goes to the database;
    ''' FormatCharData and FormatCharDataNotForProc both pass their input through here.
    ''' </summary>
    Public Function FixQuotes(ByVal strData As String) As String
        Dim strTemp As String

        strTemp = Trim(Replace(strData, "'", "'"))

        FixQuotes = strTemp

    End Function
    ''' <summary>
    ''' Reverse of the ClarityTab enum, from integer code to short label. Codes 26 and 38 both give
    ''' "PARTLY", and a number outside 1–38 returns Nothing.
    ''' </summary>
    Public Function getClarityTabValues(ByVal num As Integer) As String
        Select Case (num)
            Case 1
                Return "POINTED"
            Case 2
                Return "MEDIUM"
            Case 3
                Return "ABRADED"
            Case 4
                Return "CHIPPED"
            Case 5
                Return "DAMAGED"
            Case 6
                Return "VSF"
            Case 7
                Return "SF"
            Case 8
                Return "MF"
            Case 9
                Return "LF"
            Case 10
                Return "S.NAT"
            Case 11
                Return "M.NAT"
            Case 12
                Return "L.NAT"
            Case 13
                Return "LONG"
            Case 14
                Return "LONG FAC"
            Case 15
                Return "NONE"
            Case 16
                Return "EXT.TN"
            Case 17
                Return "VTN"
            Case 18
                Return "TN"
            Case 19
                Return "MED"
            Case 20
                Return "SLTK"
            Case 21
                Return "TK"
            Case 22
                Return "VTK"
            Case 23
                Return "EXT TK"
            Case 24
                Return "FAC"
            Case 25
                Return "POL"
            Case 26
                Return "PARTLY"
            Case 27
                Return "VHA"
            Case 28
                Return "FHA"
            Case 29
                Return "Sarine HA"
            Case 30
                Return "NOT HA"
            Case 31
                Return "EX"
            Case 32
                Return "VG"
            Case 33
                Return "GOOD"
            Case 34
                Return "FAIR"
            Case 35
                Return "POOR"
            Case 36
                Return "EX IDEAL"
            Case 37
                Return "EX (NI)"
            Case 38
                Return "PARTLY"

        End Select

    End Function
    ''' <summary>
    ''' Zero gives Nothing (not DBNull, unlike FormatNumberDataForZero). Any other value goes
    ''' through Val, becomes a Double, and is converted implicitly to the String return type, so 42
    ''' returns "42".
    ''' </summary>
    Public Function FormatNumberDataForNull(ByVal strData As Int64) As String
        If Val(strData) = 0 Then
            Return Nothing
        Else
            Return Val(strData)
        End If

    End Function
    ''' <summary>
    ''' Turns 0 into the -1 sentinel. FormatNumberDataForNeg later turns -1 into DBNull, so 0 → -1 →
    ''' DBNull when the two are chained, and a real -1 input ends up as DBNull as well.
    ''' </summary>
    Public Function FormatNumberDataForNegative(ByVal strInput As Integer) As Object
        If strInput = 0 Then
            Return -1
        Else
            Return strInput
        End If
    End Function
    ''' <summary>
    ''' Builds the date text by hand from its parts, so the output does not depend on the server
    ''' culture. Only the two format strings tested below are supported; any other strFormat returns
    ''' "".
    ''' </summary>
    Public Function FormatDateData(ByVal strInput As Date, Optional ByVal strFormat As String = "DD/MM/YYYY") As Object
        ' will assume db format dd/mm/yyyy
        Dim lstrMonth As String = ""
        Dim lintMonth As Int16

        If strFormat = "DD/MM/YYYY" Then
            ' Day and month are zero-padded: a day of 5 and a month of 3 give "05/03/" followed by
            ' the four-digit year.
            Return Strings.Format(strInput.Day, "00") & "/" & Strings.Format(strInput.Month, "00") & "/" & Strings.Format(strInput.Year, "0000")
        ElseIf strFormat = "DD-Mon-YYYY" Then
            lintMonth = strInput.Month
            If lintMonth = 1 Then
                lstrMonth = "JAN"
            ElseIf lintMonth = 2 Then
                lstrMonth = "FEB"
            ElseIf lintMonth = 3 Then
                lstrMonth = "MAR"
            ElseIf lintMonth = 4 Then
                lstrMonth = "APR"
            ElseIf lintMonth = 5 Then
                lstrMonth = "MAY"
            ElseIf lintMonth = 6 Then
                lstrMonth = "JUN"
            ElseIf lintMonth = 7 Then
                lstrMonth = "JUL"
            ElseIf lintMonth = 8 Then
                lstrMonth = "AUG"
            ElseIf lintMonth = 9 Then
                lstrMonth = "SEP"
            ElseIf lintMonth = 10 Then
                lstrMonth = "OCT"
            ElseIf lintMonth = 11 Then
                lstrMonth = "NOV"
            ElseIf lintMonth = 12 Then
                lstrMonth = "DEC"
            End If
            ' The day here is not padded, so day 5 in month 3 gives "5-MAR-" followed by the year.
            Return (strInput.Day & "-" & lstrMonth & "-" & Strings.Format(strInput.Year, "0000"))
        Else
            Return ""
        End If

    End Function


    Public Function RoundIt(ByVal Number As Object, Optional ByVal NumDigitsAfterDecimal As Long = 0, Optional ByVal IncludeLeadingDigit As TriState = TriState.UseDefault, Optional ByVal UseParensForNegativeNumbers As TriState = TriState.UseDefault, Optional ByVal GroupDigit As TriState = TriState.UseDefault) As Double

        '''@Description: Functions exactly like the Math Round function but also 
        '''  adds cnt0s (zeros) to get NumDigitsAfterDecimal; cnt's parameters 
        '''  like VB's format function.
        '''@Param: Number - Expression you would like to round to as many 
        '''  decimal places as you specify.
        '''@Param: NumDigitsAfterDecimal - Optional - Integer indicating how 
        '''  many places to the right of the decimal place are included in 
        '''  the rounding.  If omitted, 0 is assumed and an integer is 
        '''  returned (rounded)so a concatenation can be appended cnt that
        '''  causes the rounded number to display a certain way.
        '''@Param: vTriState (IncludeLeadingDigit, UseParensForNegativeNumbers, GroupDigit) - Optional - Tristate constant that indicates whether or not 
        '''  a leading zero is displayed for fractional values.
        '''@Returns: Double 

        Dim strRoundedNumber As String
        Try
            ' Val returns 0 for empty, non-numeric and zero text alike, so all of these take the
            ' whole-number path as 0. A Nothing argument throws on ToString and ends up in the
            ' Catch.
            If Val(Number.ToString) = Val("") Then
                Number = 0
            End If

            If InStr(Number.ToString, ".") > 0 Then 'once This Is satisfied, you know you 
                'have at least one decimal place after the decimal.  

                If CDbl(Number) < 0 Then
                    ' Scales by 10^NumDigitsAfterDecimal and adds half a unit away from zero, so
                    ' that truncating below rounds half away from zero. For example, -1.256 with 2
                    ' digits becomes -126.1.
                    RoundIt = (-0.5) + CDbl(Number) * (10 ^ NumDigitsAfterDecimal)
                Else
                    ' Example with 2 digits: 1.256 scales to 125.6, and adding 0.5 gives 126.1.
                    RoundIt = (0.5) + CDbl(Number) * (10 ^ NumDigitsAfterDecimal)
                End If
                'In case user is rounding something not using 0.* notation, your next 
                '  If ... Else is for when, e.g., you have a  string like 1,236.1198 
                '  w/a value like 4 specified for NumDigitsAfterDecimal.

                If InStr(RoundIt.ToString, ".") > 0 Then 'same as above
                    ' Keeps the text before the decimal point, which truncates toward zero, then
                    ' scales back down: "126.1" → 126 → 1.26. For a negative value, "-126.1" gives
                    ' -1.26. The "." tests rely on the current culture's decimal separator
                    ' appearing in ToString.
                    strRoundedNumber = Val(Mid(RoundIt.ToString, 1, _
                            InStr(RoundIt.ToString, ".") - 1)) / _
                            (10 ^ NumDigitsAfterDecimal)
                Else
                    ' The scaled value was already whole, so it only needs dividing back down.
                    strRoundedNumber = RoundIt / (10 ^ NumDigitsAfterDecimal)
                End If
            Else
                ' Values whose text has no "." are passed to formatting unchanged.
                strRoundedNumber = Number.ToString
            End If

            ' FormatNumber produces text with the requested decimals and TriState options, and
            ' assigning that text to the Double result converts it back. Grouping or parentheses
            ' therefore do not survive in the returned value, and text that cannot be converted
            ' sends control to the Catch.
            RoundIt = FormatNumber(strRoundedNumber, NumDigitsAfterDecimal, _
                        IncludeLeadingDigit, UseParensForNegativeNumbers, _
                        GroupDigit)
            ' Normalises any zero result, including a negative zero, to plain 0.
            If Val(RoundIt) = 0 Then
                RoundIt = 0
            End If
        Catch ex As Exception
            ' Every failure returns 0, so a caller cannot tell a failed conversion from a true
            ' zero.
            RoundIt = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns either DBNull or SQL text rather than a date value, for splicing into dynamic SQL.
    ''' Comparing a String with Nothing is also true for "", so empty input gives DBNull as well.
    ''' </summary>
    Public Function FormatDateData(ByVal strInput As String)
        ' will assume db format dd/mm/yyyy
        If strInput = Nothing Then
            FormatDateData = DBNull.Value
        Else
            ' Style 103 tells SQL Server's CONVERT to read the literal as dd/mm/yyyy. Embedded
            ' single quotes are doubled so the value stays inside its SQL string literal.
            FormatDateData = "CONVERT(DATETIME,'" & Replace(FormatCharData(strInput).ToString, "'", "''") & "' ,103)"
        End If

    End Function

    Public Function FormatDateDisplay(ByVal strinput As Date)
        ' Puts the zero-padded day, then a space, in front of the date text from Strings.Format.
        ' No return type is declared, so the string comes back as Object.
        FormatDateDisplay = Strings.Format(strinput.Day, "00") & " " & Strings.Format(strinput, "")
    End Function
    ''' <summary>
    ''' ADO.NET parameters need DBNull.Value to send SQL NULL, so a Nothing argument is replaced;
    ''' any other object passes through unchanged.
    ''' </summary>
    Public Function FormatDataForNull(ByVal strInput As Object) As Object
        If strInput Is Nothing Then
            Return System.DBNull.Value
        Else
            Return strInput
        End If
    End Function
    ''' <summary>
    ''' Blank or whitespace-only text becomes DBNull. Trim of Nothing yields "", so Nothing also
    ''' becomes DBNull; any other text comes back trimmed.
    ''' </summary>
    Public Function FormatCharData(ByVal strInput As String) As Object
        If Trim(strInput) = "" Then
            Return System.DBNull.Value
        Else
            Return FixQuotes(strInput)
        End If
    End Function
    Public Function FormatCharDataNotForProc(ByVal strInput As String) As Object
        If Trim(strInput) = "" Then
            Return System.DBNull.Value
        Else
            ' Gives a quoted SQL literal for dynamic query text: it's becomes 'it''s'. Blank input
            ' becomes DBNull instead of quotes.
            Return "'" & Replace(FixQuotes(strInput), "'", "''") & "'"
        End If

    End Function
    ''' <summary>
    ''' Counterpart of FormatNumberDataForNegative: the -1 sentinel becomes DBNull and every other
    ''' integer passes through.
    ''' </summary>
    Public Function FormatNumberDataForNeg(ByVal strInput As Integer) As Object
        If strInput = -1 Then
            Return System.DBNull.Value
        Else
            Return strInput
        End If
    End Function
    ''' <summary>
    ''' Treats 0 as "no value", so 0 is stored as NULL and 5 stays 5.
    ''' </summary>
    Public Function FormatNumberDataForZero(ByVal strInput As Integer) As Object
        If strInput = 0 Then
            Return System.DBNull.Value
        Else
            Return strInput
        End If
    End Function
    Public Function FormatNumberDataForDecimal(ByVal strInput As Double) As Object
        ' Only an exact 0.0 (which also equals -0.0) becomes DBNull; a tiny nonzero value such as
        ' 0.0001 is kept.
        If strInput = 0.0 Then
            Return System.DBNull.Value
        Else
            Return strInput
        End If
    End Function

    ''' <summary>
    ''' Binds a forward-only reader, so the reader is read to the end and cannot be bound a second
    ''' time. The placeholder is inserted after DataBind because binding rebuilds the item list. Its
    ''' value equals its text, "---Select---". When strId is blank, DataValueField is not set and
    ''' item values fall back to the display text.
    ''' </summary>
    Public Sub fncFillDropDownList(ByRef objDDL As DropDownList, ByRef DR As SqlDataReader, ByVal strValue As String, Optional ByVal strId As String = "")


        objDDL.DataSource = DR
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()
        objDDL.Items.Insert(0, "---Select---")

    End Sub

    ''' <summary>
    ''' Same binding as fncFillDropDownList but with no placeholder item, because a check box list
    ''' has no "nothing chosen" entry.
    ''' </summary>
    Public Sub fncFillCheckBoxList(ByRef objDDL As CheckBoxList, ByRef DR As SqlDataReader, ByVal strValue As String, Optional ByVal strId As String = "")


        objDDL.DataSource = DR
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()


    End Sub

    ''' <summary>
    ''' Same as the check box version, for radio buttons; no placeholder is added.
    ''' </summary>
    Public Sub fncFillRedioButtonList(ByRef objDDL As RadioButtonList, ByRef DR As SqlDataReader, ByVal strValue As String, Optional ByVal strId As String = "")


        objDDL.DataSource = DR
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()


    End Sub

    Public Sub fncFillDropDownListWithDS(ByRef objDDL As DropDownList, ByRef DS As DataSet, ByVal strValue As String, Optional ByVal strId As String = "", Optional ByVal FilterCriteria As String = "")
        ' Only the first table of the DataSet is used, and an empty DataSet throws here.
        ' FilterCriteria is a DataView RowFilter expression where "" keeps all rows, and the empty
        ' sort keeps the table order.
        Dim dv As New DataView(DS.Tables(0), FilterCriteria, "", DataViewRowState.CurrentRows)
        objDDL.DataSource = dv
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()
        objDDL.Items.Insert(0, "---Select---")
    End Sub
    ''' <summary>
    ''' Same as fncFillDropDownListWithDS, taking the DataTable directly.
    ''' </summary>
    Public Sub fncFillDropDownListWithDt(ByRef objDDL As DropDownList, ByRef Dt As DataTable, ByVal strValue As String, Optional ByVal strId As String = "", Optional ByVal FilterCriteria As String = "")
        Dim dv As New DataView(Dt, FilterCriteria, "", DataViewRowState.CurrentRows)
        objDDL.DataSource = dv
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()
        objDDL.Items.Insert(0, "---Select---")
    End Sub

    ''' <summary>
    ''' Same as fncFillDropDownListWithDt, but the placeholder is the shorter "-Sel-" text.
    ''' </summary>
    Public Sub fncFillDropDownListWithPrefix(ByRef objDDL As DropDownList, ByRef Dt As DataTable, ByVal strValue As String, Optional ByVal strId As String = "", Optional ByVal FilterCriteria As String = "")
        Dim dv As New DataView(Dt, FilterCriteria, "", DataViewRowState.CurrentRows)
        objDDL.DataSource = dv
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()
        objDDL.Items.Insert(0, "-Sel-")
    End Sub
    ''' <summary>
    ''' DataTable version for check box lists; no placeholder is inserted.
    ''' </summary>
    Public Sub fncFillCheckBoxListWithDt(ByRef objDDL As CheckBoxList, ByRef Dt As DataTable, ByVal strValue As String, Optional ByVal strId As String = "", Optional ByVal FilterCriteria As String = "")
        Dim dv As New DataView(Dt, FilterCriteria, "", DataViewRowState.CurrentRows)
        objDDL.DataSource = dv
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()
    End Sub

    ''' <summary>
    ''' Binds the first table of the DataSet, filtered by FilterCriteria; no placeholder is
    ''' inserted.
    ''' </summary>
    Public Sub fncFillCheckBoxListWithDS(ByRef objDDL As CheckBoxList, ByRef DS As DataSet, ByVal strValue As String, Optional ByVal strId As String = "", Optional ByVal FilterCriteria As String = "")
        Dim dv As New DataView(DS.Tables(0), FilterCriteria, "", DataViewRowState.CurrentRows)
        objDDL.DataSource = dv
        objDDL.DataTextField = strValue
        If strId.Trim <> "" Then objDDL.DataValueField = strId
        objDDL.DataBind()

    End Sub

    ''' <summary>
    ''' List box version of the DataSet binding; no placeholder is inserted.
    ''' </summary>
    Public Sub fncFillListBoxWithDS(ByRef objLB As ListBox, ByRef DS As DataSet, ByVal strValue As String, Optional ByVal strId As String = "", Optional ByVal FilterCriteria As String = "")
        Dim dv As New DataView(DS.Tables(0), FilterCriteria, "", DataViewRowState.CurrentRows)
        objLB.DataSource = dv
        objLB.DataTextField = strValue
        If strId.Trim <> "" Then objLB.DataValueField = strId
        objLB.DataBind()

    End Sub

    ''' <summary>
    ''' Clears the selection, then selects the first item whose value equals id (when id is not 0)
    ''' and then the first item whose text equals txt (when txt is given). With id 0 and empty txt
    ''' nothing is selected, so the list shows its first item. A DropDownList refuses two selected
    ''' items when it renders, so id and txt should point at the same item or only one should be
    ''' given.
    ''' </summary>
    Public Sub fncSetDropDown(ByRef objDDL As DropDownList, ByVal id As Long, Optional ByVal txt As String = "")
        objDDL.SelectedIndex = -1
        Dim lstItem As ListItem
        If Not id = 0 Then
            For Each lstItem In objDDL.Items
                ' The comparison is with CStr(id), so an item value of "07" does not match id 7.
                If lstItem.Value = CStr(id) Then
                    lstItem.Selected = True
                    Exit For
                End If
            Next
        End If
        If Not txt = "" Then
            For Each lstItem In objDDL.Items
                If lstItem.Text = txt Then
                    lstItem.Selected = True
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Enum Forms


        Company = 1

    End Enum

    ''' <summary>
    ''' test and UserStatus share the value 1, so converting 1 back to a name can give either
    ''' member.
    ''' </summary>
    Public Enum LookupMst
        test = 1
        UserStatus = 1
        ScreenType = 2
        TariffUnit = 4
        GoodsType = 5
        ReceptionType = 6
        Finish = 8
        DiamondColor = 13
        DiamondShape = 14
        Culet = 15
        Girdle = 16
        DiamondFinish = 17
        DiamondClarity = 18
        DiamondJob = 29
        ReceptionStatus = 33
        CommentsType = 36
        LaserMachine = 39
        SarinMachine = 40
        ExportFormat = 41
        TallyHead = 11
        CaltaVo = 52
        CybeVex = 51
        SoltaVik = 179

    End Enum

    Public Enum LookupValue
        Analysis = 30
        Bill = 31
        Invoice = 32
        Ready = 33
        Reception = 39
        Out = 34
    End Enum

    Public Enum LookUpDetlId
        detId = 1
    End Enum

    ''' <summary>
    ''' Values are not in declaration order: ActionView is 1, and insert, update and delete are 2 to
    ''' 4.
    ''' </summary>
    Public Enum Action

        ActionInsert = 2
        ActionUpdate = 3
        ActionDelete = 4
        ActionView = 1

    End Enum
    Public Enum SubModule
        Master = 2000
        Transaction = 3000
        Reports = 4000
        Utility = 9000
        Setup = 1000
        Security = 6000
    End Enum
    ''' <summary>
    ''' Several screens have different numbers here than in ScreenId, such as CurrencyMaster (1950
    ''' vs 1700) and Invoice (3930 vs 2500), so the two enums cannot be swapped for each other.
    ''' </summary>
    Public Enum FindScreen
        Customer = 2700
        Employee = 2300
        Company = 1100
        Location = 1200
        Parameter = 1400
        parameter_global = 1410
        Department = 1300
        Student = 2100
        Course = 1600
        CourseSchedule = 2200
        Country = 1930
        DiamondPicture = 2910
        CurrencyMaster = 1950
        ExchangeRate = 2600
        CustomerJobDiscount = 2800
        JobLink = 2900
        Billing = 3700
        Invoice = 3930
    End Enum

    ''' <summary>
    ''' Employee and school share 2300, so converting that number to a name is ambiguous.
    ''' </summary>
    Public Enum ScreenId
        Location = 1200
        Company = 1100
        Parameter = 1400
        parameter_global = 1410
        Employee = 2300
        Department = 1300
        Customer = 2700
        Student = 2100
        Course = 1600
        User = 6200
        UserGroup = 6100
        UserGroupRights = 6300
        CourseSchedule = 2200
        Country = 1930
        DiamondPicture = 2910
        CurrencyMaster = 1700
        ExchangeRate = 2600
        CustomerJobDiscount = 2800
        JobLink = 2900
        Grading = 3500
        Billing = 3700
        Invoice = 2500
        ConfigComments = 5200
        Reception = 3100
        school = 2300


    End Enum

    Public Enum UserRole
        Superuser = 39
    End Enum
    ''' <summary>
    ''' Encrypts with DES in the provider's default mode and padding and returns Base64 text, whose
    ''' '+', '/' and '=' characters need URL encoding before they go into a query string. Empty
    ''' input returns "". On any exception the exception message is returned in place of ciphertext,
    ''' so callers cannot tell the two apart by type.
    ''' </summary>
    Public Function EncryptURL(ByVal stringToEncrypt As String) As String

        Dim SEncryptionKey As String = ConfigurationManager.AppSettings("URLEncryptionKey")
        Dim DES As DESCryptoServiceProvider
        Dim inputByteArray As Byte()

        Try

            If (stringToEncrypt <> "") Then
                ' DES needs exactly 8 key bytes. Left takes the first 8 characters, so the key is
                ' 8 bytes only when the setting has at least 8 single-byte UTF-8 characters; any
                ' other length makes CreateEncryptor throw and the message is returned.
                key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
                DES = New DESCryptoServiceProvider()
                inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt)
                Dim ms As New MemoryStream()
                Dim cs As New CryptoStream(ms, DES.CreateEncryptor(key, IV), CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                ' FlushFinalBlock writes the padded last block into the memory stream; without it
                ' ToArray would miss the final block.
                cs.FlushFinalBlock()
                Return Convert.ToBase64String(ms.ToArray())
            Else
                Return ""
            End If

        Catch ex As Exception
            Return (ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Encrypts with TripleDES, keyed by the MD5 hash of the CryptoKey setting with the shared
    ''' vector, and returns Base64; Decrypt reverses it. Any failure returns "".
    ''' </summary>
    Public Function Encrypt(ByVal Str As String) As String


        Dim objTDESprovider As New TripleDESCryptoServiceProvider
        Dim objHashMDSprovider As New MD5CryptoServiceProvider

        Dim inputByteArray() As Byte

        Try

            ' ASCII encoding turns every non-ASCII character into '?', so Decrypt cannot bring
            ' those characters back.
            inputByteArray = Encoding.ASCII.GetBytes(Str)

            'Build the encryption key
            objTDESprovider.Key = objHashMDSprovider.ComputeHash(Encoding.ASCII.GetBytes(lscryptoKey))

            'Set the vector.
            objTDESprovider.IV = lbtVector
            ' TransformFinalBlock encrypts the whole input and its padding in one call, so no
            ' stream is needed.
            Str = Convert.ToBase64String(objTDESprovider.CreateEncryptor().TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
            Return Str
        Catch ex As Exception
            Return ""
        Finally
            ' Runs on success and on failure, releasing the providers' resources along with the
            ' key and IV they hold.
            objTDESprovider.Clear()
            objHashMDSprovider.Clear()
            objTDESprovider = Nothing
            objHashMDSprovider = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Inverse of Encrypt: it needs the same CryptoKey setting and vector. Bad Base64, a wrong key
    ''' or bad padding throw and return "", the same result as decrypting an encrypted empty string.
    ''' </summary>
    Public Function Decrypt(ByVal Str As String) As String

        Dim objTDESprovider As New TripleDESCryptoServiceProvider
        Dim objHashMDSprovider As New MD5CryptoServiceProvider
        Dim inputByteArray() As Byte

        Try


            inputByteArray = Convert.FromBase64String(Str)
            'Build The Encryption Key
            objTDESprovider.Key = objHashMDSprovider.ComputeHash(Encoding.ASCII.GetBytes(lscryptoKey))

            'Set The Vector.

            objTDESprovider.IV = lbtVector
            ' The bytes are decoded as ASCII to match how Encrypt encoded them.
            Return Encoding.ASCII.GetString(objTDESprovider.CreateDecryptor().TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
        Catch ex As Exception
            Return ""
        Finally
            objTDESprovider.Clear()
            objHashMDSprovider.Clear()
            objTDESprovider = Nothing
            objHashMDSprovider = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Swaps the first two slash-separated parts, so dd/mm/yyyy text becomes mm/dd/yyyy, without
    ''' checking that they are numbers. Empty text, and Nothing (which also equals ""), is returned
    ''' unchanged. Only the whole string is trimmed, not each part.
    ''' </summary>
    Public Function Getdate(ByVal strDate As String) As String


        Dim strArr() As String

        Try

            If Not strDate = "" Then

                strArr = strDate.Trim().Split("/")
                Return strArr(1) & "/" & strArr(0) & "/" & strArr(2)
            Else
                Return strDate
            End If


        Catch ex As Exception

            ' Fewer than three parts throw IndexOutOfRange and land here, so callers must check
            ' for this fixed fallback string.
            Return "11/11/1111"
        End Try

    End Function
    ''' <summary>
    ''' Same body and results as Getdate(String), kept as a separate entry point.
    ''' </summary>
    Public Function Getdate_I(ByVal strDate As String) As String


        Dim strArr() As String

        Try

            If Not strDate = "" Then

                strArr = strDate.Trim().Split("/")
                Return strArr(1) & "/" & strArr(0) & "/" & strArr(2)
            Else
                Return strDate
            End If


        Catch ex As Exception

            Return "11/11/1111"
        End Try

    End Function

    Public Function FormatDate(ByVal strDate As String) As String


        Try

            ' CDate parses the input with the current culture, so how ambiguous text such as
            ' day/month is read depends on the server settings. The output is always rebuilt as
            ' zero-padded dd/mm/yyyy.
            If Not strDate = "" Then

                Return Strings.Format(DateAndTime.Day(CDate(strDate)), "00") & "/" & Strings.Format(DateAndTime.Month(CDate(strDate)), "00") & "/" & Strings.Format(DateAndTime.Year(CDate(strDate)), "0000")
            Else
                Return strDate
            End If


        Catch ex As Exception

            Return "11/11/1111"
        End Try

    End Function


    ''' <summary>
    ''' Reads the parts by position as day/month/year and passes them to DateSerial, which converts
    ''' them implicitly. DateSerial rolls values over, so a day part of 32 in month 1 gives the
    ''' first day of month 2. Missing or non-numeric parts return the fixed fallback date.
    ''' </summary>
    Public Function Getdate1(ByVal strDate As String) As DateTime


        Dim strArr() As String
        Try

            strArr = strDate.Trim().Split("/")

            Return DateSerial(strArr(2), strArr(1), strArr(0))

        Catch ex As Exception

            Return CDate("11/11/1900")
        End Try

    End Function


    ''' <summary>
    ''' The parts are not padded, so day 5 in month 3 gives "5/3/" followed by the year. The
    ''' Integers are converted implicitly as the String array is built.
    ''' </summary>
    Public Function Getdate(ByVal strDate As DateTime) As String

        Try

            Dim datstr As String()
            datstr = {Day(strDate), "/", Month(strDate), "/", Year(strDate)}
            Return String.Concat(datstr)

        Catch ex As Exception

            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Parses with CDate, rebuilds the text as MM/dd/yyyy, and parses it again with CDate under the
    ''' current culture. Empty text goes to CDate(""), which throws, so the Catch returns the
    ''' fallback date.
    ''' </summary>
    Public Function Get_date_MM_DD_YYYY(ByVal strDate As String) As Date
        Try

            If Not strDate = "" Then

                Dim strcontate() As String = {Strings.Format(DateAndTime.Month(CDate(strDate)), "00"), "/", Strings.Format(DateAndTime.Day(CDate(strDate)), "00"), "/", Strings.Format(DateAndTime.Year(CDate(strDate)), "0000")}


                Return CDate(String.Concat(strcontate))
            Else
                Return CDate(strDate)
            End If


        Catch ex As Exception

            Return CDate("11/11/1111")
        End Try
    End Function

    ''' <summary>
    ''' Returns a value from min up to max - 1, for example 10 to 98 for (10, 99); it returns min
    ''' when the range is empty. Four bytes from the cryptographic generator form a UInt32 that is
    ''' reduced modulo the range width.
    ''' </summary>
    Private Function RandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
        If max <= min Then Return min
        Dim bytes(3) As Byte
        Using random As New RNGCryptoServiceProvider()
            random.GetBytes(bytes)
        End Using
        Return min + CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(max - min))
    End Function

    '	''' <summary>

    '	''' Generates a random string with the given length

    '	''' </summary>

    Private Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean) As String
        Dim builder As New StringBuilder()
        Dim ch As Char

        For i As Integer = 0 To size - 1
            ' 65 plus 0–25 gives the uppercase letters 'A' to 'Z'; lowerCase converts the whole
            ' string afterwards.
            ch = Convert.ToChar(Convert.ToInt32(65 + RandomNumber(0, 26)))
            builder.Append(ch)
        Next i

        If lowerCase Then
            Return builder.ToString().ToLower()
        End If

        Return builder.ToString()
    End Function

    '	''' <summary>

    '	''' Generates a random password.

    '	''' </summary>

    '	''' <returns>

    '	''' a random password

    '	''' </returns>

    Public Function GetPassword() As String
        ' Always eight characters in the pattern letter, letter, digit, digit, letter, letter,
        ' digit, digit, such as "ab12cd34". The number parts are 10–98, so each is exactly two
        ' digits.
        Dim builder As New StringBuilder()
        builder.Append(RandomString(2, True))
        builder.Append(RandomNumber(10, 99))
        builder.Append(RandomString(2, True))
        builder.Append(RandomNumber(10, 99))
        Return builder.ToString()


    End Function

    ''' <summary>
    ''' Returns an open SqlDataReader from the stored procedure; the caller consumes it, for example
    ''' through fncFillDropDownList, and must close it when done.
    ''' </summary>
    Public Function Get_lookup_value(ByVal location_id As Int32, ByVal lookup_id As Int32) As SqlDataReader
        Dim SqlParam(1) As System.Data.IDbDataParameter
        SqlParam(0) = New SqlParameter("@locationid", location_id)
        SqlParam(1) = New SqlParameter("@lookupId", lookup_id)
        Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_MST_GET_SP", SqlParam))
    End Function

    ''' <summary>
    ''' Same parameters as Get_lookup_value, sent to a different stored procedure.
    ''' </summary>
    Public Function Get_lookup_value_for_plot(ByVal location_id As Int32, ByVal lookup_id As Int32) As SqlDataReader
        Dim SqlParam(1) As System.Data.IDbDataParameter
        SqlParam(0) = New SqlParameter("@locationid", location_id)
        SqlParam(1) = New SqlParameter("@lookupId", lookup_id)
        Return (SQLHelper.ExecuteDataReader(CommandType.StoredProcedure, "COM_LOOKUP_VALUES_MST_GET_FOR_PLOT_SP", SqlParam))
    End Function

    ''' <summary>
    ''' Runs the text exactly as given. Values inside it must already be SQL literals, such as those
    ''' built by FormatCharDataNotForProc or FormatDateData(String).
    ''' </summary>
    Public Function Execute_qyery(ByVal query As String) As DataTable
        Dim dt_result As DataTable
        dt_result = SQLHelper.ExecuteDataTable(CommandType.Text, query)
        Return dt_result
    End Function

    ''' <summary>
    ''' Grants access when the stored procedure returns at least one row for the role, form and
    ''' location. Any exception returns False, so a database error denies access.
    ''' </summary>
    Public Function Get_Page_right(ByVal FORM_NAME As String, ByVal user_role_id As String, ByVal location_id As Integer) As Boolean
        Try
            Dim dt As DataTable
            Dim dr_result As Boolean = False
            Dim SqlParam(2) As System.Data.IDbDataParameter
            SqlParam(0) = New SqlParameter("@USER_ROLE", user_role_id)
            SqlParam(1) = New SqlParameter("@FORM_NAME", FORM_NAME)
            SqlParam(2) = New SqlParameter("@LOCATION_ID ", location_id)


            dt = SQLHelper.ExecuteDataTable(CommandType.StoredProcedure, "SEC_USER_SCREEN_AUTH_SP", SqlParam)
            If dt.Rows.Count > 0 Then
                dr_result = True
            Else
                dr_result = False
            End If
            Return dr_result
        Catch ex As Exception
            Return False
        Finally

        End Try

    End Function

End Module
