' Gathers web helpers: configuration and environment lookups, registry reads, select lists from an
' XML data file, the database connection string, and input checks. GetAppSetting, GetEnvironment,
' GetSiteLabel, GetDataXML and GetConnectionString cache their results in the ASP.NET session.
' They therefore need HttpContext.Current with session state, and repeat calls in one session skip
' the configuration, registry and file reads. GetEnvironment feeds GetAppSetting and GetSiteLabel.
' GetAppSetting feeds GetDataXML and GetConnectionString, and the latter also uses getRegValue and
' Crypt.DecryptTripleDES.
Imports System.Web.Mvc
Imports System.Web
Imports System.Configuration
Imports System.Xml
Imports System.Xml.Linq
Imports System.Text.RegularExpressions
Imports System.Collections.Generic

Public Class Util

    ''' <summary>
    ''' A non-empty entry for Key in the diffConfig section of the current environment overrides the
    ''' plain appSettings value; with environment TEST, diffConfig/TEST is consulted first. The
    ''' result is cached in session under "Label" plus Key.
    ''' </summary>
    Public Shared Function GetAppSetting(ByVal Key As String) As String

        If HttpContext.Current.Session("Label" & Key) IsNot Nothing Then
            Return HttpContext.Current.Session("Label" & Key)
        End If

        Dim env As String = GetEnvironment()
        Dim val As String = ConfigurationManager.AppSettings(Key)


        Dim value As String = ""
        ' Only a section exposed as a Hashtable is used; any other section type, or no section,
        ' gives Nothing and skips the override.
        Dim h As System.Collections.Hashtable = TryCast(ConfigurationManager.GetSection("diffConfig/" & env), System.Collections.Hashtable)
        If h IsNot Nothing Then value = h(Key)

        If value <> "" Then
            HttpContext.Current.Session("Label" & Key) = value
            Return value
        End If

        ' If appSettings lacks the key too, Nothing is stored, the cache check above then fails,
        ' and the lookup repeats on the next call.
        HttpContext.Current.Session("Label" & Key) = val
        Return val
    End Function

    Public Shared Function GetSiteLabel() As String

        If HttpContext.Current.Session("SiteLabel") IsNot Nothing Then
            Return HttpContext.Current.Session("SiteLabel")
        End If

        Dim ENV As String = GetEnvironment()
        ' Production gets an empty label; any other environment keeps its name, so TEST gives
        ' TEST.
        If ENV = "PROD" Then
            ENV = ""
        End If
        HttpContext.Current.Session("SiteLabel") = ENV

        Return ENV

    End Function

    Public Shared Function GetEnvironment() As String

        If HttpContext.Current.Session("Environment") IsNot Nothing Then
            Return HttpContext.Current.Session("Environment")
        End If
        ' The environment comes from the Label value of a LocalMachine registry key. A missing key
        ' or value gives an empty string, which is treated as PROD.
        Dim ENV As String = getRegValue("SOFTWARE\priralin.jp\ENV", "Label")
        If ENV = "" Then
            ENV = "PROD"
        End If
        HttpContext.Current.Session("Environment") = ENV

        Return ENV

    End Function


    Public Shared Function getRegValue(ByVal RegKeyPath As String, ByVal Value As String) As String

        ' Opens the key read-only. A missing key returns an empty string and a missing value falls
        ' back to the empty default, so callers get a string in both cases.
        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKeyPath, False)

            If rk Is Nothing Then
                Return ""
            Else
                Return rk.GetValue(Value, "").ToString()
            End If
        End Using
    End Function

    ''' <summary>
    ''' Appends to ctrl one SelectListItem per WebFormData element whose Value1 matches KeyNo,
    ''' keeping items already in ctrl. Each item uses JPNAME as text and Value2 as value.
    ''' Integer.Parse orders by SortNo numerically, so 2 comes before 10, and a non-numeric SortNo
    ''' throws.
    ''' </summary>
    Public Shared Sub AddListItem(ByRef ctrl As List(Of SelectListItem), ByVal KeyNo As Integer)

        'Create XML
        Dim xmldt As XElement = Util.GetDataXML()

        'Get DataXML from Session
        Dim list As IEnumerable(Of XElement) = _
        From d In xmldt.Descendants("WebFormData") _
        Where d.Attribute("Value1").Value = KeyNo _
        Order By Integer.Parse(d.Attribute("SortNo").Value)

        'Add Digit
        For Each d As XElement In list
            ' Converting a missing attribute to String yields Nothing rather than throwing.
            Dim v As String = d.Attribute("Value2")
            Dim t As String = d.Attribute("JPNAME")
            ctrl.Add(New SelectListItem With {.Text = t, .Value = v})
        Next

    End Sub

    ''' <summary>
    ''' Returns the JPNAME of the WebFormData element matching both keyNo and Code. With several
    ''' matches the last one wins, and with none the result is an empty string.
    ''' </summary>
    Public Shared Function GetDataName(ByVal keyNo As String, ByVal Code As String) As String

        'Create XML
        Dim xmldt As XElement = Util.GetDataXML()

        'Getbuildingname
        Dim strData As String = ""
        ' Reading .Value throws when an element lacks Value1 or Value2.
        Dim list As IEnumerable(Of XElement) = _
        From d In xmldt.Descendants("WebFormData") _
        Where d.Attribute("Value1").Value = keyNo AndAlso d.Attribute("Value2").Value = Code

        For Each d As XElement In list
            strData = d.Attribute("JPNAME")
        Next
        Return strData
    End Function


    ''' <summary>
    ''' The parsed document itself, not its path, is cached under this session key. Each session
    ''' therefore loads the file once and does not see later edits to it.
    ''' </summary>
    Public Shared Function GetDataXML() As XElement

        If HttpContext.Current.Session("SessionDataXmlPath") IsNot Nothing Then
            Return HttpContext.Current.Session("SessionDataXmlPath")
        End If
        Dim DataXmlPath As String = Util.GetAppSetting("DataXmlPath")
        ' MapPath turns the configured virtual path into a physical file path.
        Dim strPath As String = HttpContext.Current.Server.MapPath(DataXmlPath)

        Dim _data As XElement = XElement.Load(strPath)
        HttpContext.Current.Session("SessionDataXmlPath") = _data
        Return _data

    End Function

    Public Shared Function GetConnectionString() As String

        If HttpContext.Current.Session("SessionDBConnectionString") IsNot Nothing Then
            Return HttpContext.Current.Session("SessionDBConnectionString")
        End If

        ' The app setting names the registry key that holds every connection value read below.
        Dim TD3regKey As String = GetAppSetting("DBConnectionRegKey")

        Dim DBServer As String = getRegValue(TD3regKey, "DBServer") '"DBServer"
        Dim DBPort As String = getRegValue(TD3regKey, "DBPort") '"DBPort"
        Dim DBName As String = getRegValue(TD3regKey, "DBName") '"DBName"
        Dim DBUser As String = getRegValue(TD3regKey, "DBUser") '"DBUser"
        Dim DBEncryptedSeedKey As String = getRegValue(TD3regKey, "DBEncryptedSeedKey") '"DBEncryptedSeedKey"
        Dim DBEncryptedPassword As String = getRegValue(TD3regKey, "DBEncryptedPassword") '"DBEncryptedPassword"
        ' The password is stored encrypted, and the seed key read beside it is the key string
        ' Triple DES needs to recover it.
        Dim DBPassword As String = Crypt.DecryptTripleDES(DBEncryptedSeedKey, DBEncryptedPassword)

        ' A non-empty port joins the server with a comma, so server db1 and port 1433 give Data
        ' Source=db1,1433; an empty port leaves just db1.
        HttpContext.Current.Session("SessionDBConnectionString") = "Data Source=" & DBServer & IIf(DBPort = "", "", "," & DBPort) & _
                         ";Initial Catalog=" & DBName & _
                         ";User ID=" & DBUser & _
                         ";Password=" & DBPassword & _
                         ";"

        'Setdbconnectionstring
        Return "Data Source=" & DBServer & IIf(DBPort = "", "", "," & DBPort) & _
                         ";Initial Catalog=" & DBName & _
                         ";User ID=" & DBUser & _
                         ";Password=" & DBPassword & _
                         ";"

    End Function

    '// *********************************
    '// *　入力チェック
    '// *********************************
    Public Shared Function IsNumeric(ByVal value As String) As Boolean

        ' The * quantifier lets an empty string pass, and Nothing makes IsMatch throw.
        Dim reg As New System.Text.RegularExpressions.Regex("^[0-9]*$")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IsAlphaNumeric(ByVal value As String) As Boolean

        ' Also true for an empty string, because of the * quantifier.
        Dim reg As New System.Text.RegularExpressions.Regex("^[0-9a-zA-Z]*$")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IsMail(ByVal value As String) As Boolean

        Dim reg As New System.Text.RegularExpressions.Regex("^[a-zA-Z_0-9]+([-+.][a-zA-Z_0-9]+)*@[a-zA-Z_0-9]+([-.][a-zA-Z_0-9]+)*\.[a-zA-Z_0-9]+([-.][a-zA-Z_0-9]+)*$")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IsKatakana(ByVal value As String) As Boolean
        ' Unlike the checks above, + rejects an empty string; only full-width katakana and the
        ' long vowel mark may appear.
        Dim reg As New System.Text.RegularExpressions.Regex("^[ァ-ヶー]+$")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IncludeSpecialCharacter(ByVal value As String) As Boolean

        ' Unanchored, so any one listed symbol anywhere in the text makes the result true.
        Dim reg As New System.Text.RegularExpressions.Regex("[①②③④⑤⑥⑦⑧⑨⑩⑪⑫⑬⑭⑮⑯⑰⑱⑲⑳ⅠⅡⅢⅣⅤ≡∑∫∮√⊥∠∟⊿∵∩∪№㏍℡㊤㊥㊦㊧㊨㈱㈲㈹㍾㍽㍼㍻㍉㎜㎝㎞㎎㎏㏄㍉㌔㌢㍍㌘㌧㌃㌶㍑㍗㌍㌦㌣㌫㍊㌻ⅠⅡⅢⅣⅤⅥⅦⅧⅨⅩ]+")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IncludeHarfCharacter(ByVal value As String) As Boolean

        ' Matches any printable ASCII character from space to tilde or any half-width katakana, so
        ' abcあ returns true and あい returns false.
        Dim reg As New System.Text.RegularExpressions.Regex("[ -~｡-ﾟ]+")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IncludeZenAlphabet(ByVal value As String) As Boolean

        ' True when any full-width Latin letter appears anywhere.
        Dim reg As New System.Text.RegularExpressions.Regex("[ａ-ｚＡ-Ｚ]+")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function IncludeZenNumeric(ByVal value As String) As Boolean

        ' True when any full-width digit appears anywhere.
        Dim reg As New System.Text.RegularExpressions.Regex("[０-９]+")
        Return reg.IsMatch(value)
    End Function

    Public Shared Function GetHtmlEncode(ByVal value As String) As String

        ' Encoding turns characters such as < and & into entities like &lt; and &amp;.
        Return HttpUtility.HtmlEncode(value)

    End Function

    Public Shared Function GetHtmlDecode(ByVal value As String) As String

        Return HttpUtility.HtmlDecode(value)

    End Function

    ''' <summary>
    ''' Accepts 6 to 20 ASCII letters and digits with at least one digit, one lowercase and one
    ''' uppercase letter. Abc123 passes, abc123 fails for lacking an uppercase letter, and Abc12
    ''' fails for length.
    ''' </summary>
    Public Shared Function ValidatePassword(ByVal pwd As String) As Boolean

        Dim reg6to20 As New Regex("^[a-zA-Z0-9]{6,20}$")
        Dim reg0to9 As New Regex("[0-9]")
        Dim rega_z As New Regex("[a-z]")
        Dim regUpperA_Z As New Regex("[A-Z]")

        If reg6to20.IsMatch(pwd) Then
            ' And evaluates all three tests even after one fails, unlike AndAlso, but the result
            ' is the same.
            If reg0to9.IsMatch(pwd) And rega_z.IsMatch(pwd) And regUpperA_Z.IsMatch(pwd) Then
                Return True
            End If
        End If

        Return False

    End Function

End Class
