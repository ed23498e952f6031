Imports System.Xml
Imports EAI_Utils
Imports System.Text
Imports System.CodeDom.Compiler ' use for math evaluations
Imports System.Reflection 'use for math evaluations

''' <summary>
''' Each public Return* method takes a comma-separated rule string whose field 0 is the command
''' name; the later fields are element paths, literals or numbers. A path field is prefixed with
''' "//" so it matches its first occurrence anywhere in the document. The result comes back as an
''' untyped Object, and most failures are swallowed into an empty or default value rather than
''' thrown.
''' </summary>
Public Class Mapper

    ''' <summary>
    ''' Many transform methods assign a fresh clsLog4Net here on entry, but only
    ''' ReturnAttributeBinding writes to it, and it creates one first if the field is still Nothing.
    ''' </summary>
    Private log As clsLog4Net

    ''' <summary>
    ''' Backing fields for ProcessValue and ProcessName. GetProcessRules fills them, and
    ''' ReturnIfNode and ReturnValueFromTable read them right after calling it, so the lookup result
    ''' travels through instance state. Overlapping calls on one instance would overwrite each
    ''' other's result.
    ''' </summary>
    Dim _Process_Value As String
    Dim _Process_Name As String

    Private Property ProcessValue As String
        Get
            Return _Process_Value
        End Get
        Set(value As String)
            _Process_Value = value
        End Set
    End Property

    Private Property ProcessName As String
        Get
            Return _Process_Name
        End Get
        Set(value As String)
            _Process_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Fields are counted from 0: field 1 is the literal to return and an optional field 2 is a
    ''' .NET date format. TIME, GUID and DST are matched anywhere in the whole parameter string, so
    ''' they act as keywords even when they sit inside the literal or the format.
    ''' </summary>
    Public Function ReturnConstantNode(ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strDateTime As String = "yyyy-MM-ddTHH:mm:ss.fff"
        Dim strCheck As String()
        Dim strMode As String
        Dim intBreak As Integer
        Dim dtDate As DateTime
        Dim dtToday As DateTime
        Dim zone As System.TimeZone
        Dim tsOffset As TimeSpan

        Try
            'xPath= Enter Parameters
            'check for date time format
            intBreak = xPath.Split(",").Length
            ' Three or more fields means field 2 replaces the default millisecond-precision
            ' layout.
            If intBreak > 2 Then
                strDateTime = xPath.Split(",")(2)
            End If

            If xPath.Contains("TIME") Then
                dtDate = DateTime.Now
                ' Uses local time, so a field 2 of "yyyyMMdd" yields eight digits of today's local
                ' date.
                strOut = dtDate.ToString(strDateTime)
            ElseIf xPath.Contains("GUID") Then
                Dim guid As Guid = Guid.NewGuid()
                ' The "D" format gives 32 hex digits grouped by hyphens, without braces.
                strOut = guid.ToString("D")
            Else
                ' With no comma there is no field 1, so the index throws and the catch leaves the
                ' initial empty string.
                strOut = xPath.Split(",")(1)
            End If

            ' DST appends the local UTC offset in +hh:mm or -hh:mm form to whatever was produced
            ' above, such as a TIME value.
            If xPath.Contains("DST") Then
                If strOut <> "" Then
                    zone = System.TimeZone.CurrentTimeZone
                    dtToday = DateTime.Now
                    dtDate = zone.ToUniversalTime(dtToday)
                    ' tsOffset is UTC minus local, the reverse of the usual sign. In a zone five
                    ' hours behind UTC it is +05:00 and the code emits "-05:00"; in a zone two
                    ' hours ahead it is -02:00 and the code emits "+02:00".
                    tsOffset = dtDate - dtToday
                    strOut = strOut & If(tsOffset < TimeSpan.Zero, "+", "-") & tsOffset.Duration().ToString("hh\:mm")
                End If
            End If

            ' An exception falls through to the final Return with whatever strOut held at that
            ' point.
            Return strOut
        Catch ex As Exception
            'do nothing
        End Try

        Return strOut
    End Function

    'return return spilt node base on delimiter
    Public Function ReturnSplitNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String, Optional xVal As String = "")


        Dim xmlNode As Xml.XmlNode
        Dim strVal As String
        Dim strOut As Object = ""

        Try
            ' A missing node makes InnerXml throw, and the method returns "".
            xmlNode = xDOC.SelectSingleNode("//" & xPath)
            strVal = xmlNode.InnerXml
            ' Values of three characters or fewer give "". Otherwise, xVal containing "area" takes
            ' the text before the first hyphen and "local" the text after it: "555-1234" gives
            ' "555" or "1234". Neither keyword, or "local" with no hyphen in the value, leaves "".
            If strVal.Length > 3 Then
                If xVal.Contains("area") Then
                    strOut = strVal.Split("-")(0)
                ElseIf xVal.Contains("local") Then
                    strOut = strVal.Split("-")(1)
                End If
            End If

        Catch ex As Exception
            'do nothing
        End Try

        Return strOut

    End Function

    ''' <summary>
    ''' Runs the process-rule stored procedure and publishes the first row's Process_Value and
    ''' Process_Name through the private properties instead of returning them. The ByRef arguments
    ''' are only read, never assigned.
    ''' </summary>
    Public Sub GetProcessRules(ByRef Sender As String, ByRef ProcessVal As String, ByRef ProcessAct As String, ByVal ProName As String)

        Dim DB As clsDBcalls
        ' Both properties are cleared before the query. A missing row or any exception therefore
        ' leaves them Nothing, which is how callers detect a miss.
        ProcessValue = Nothing
        ProcessName = Nothing
        Try

            DB = New clsDBcalls()
            Dim ds As DataSet
            Dim ConstStr As String = System.Configuration.ConfigurationManager.ConnectionStrings("ConDB_APS").ToString
            Dim strValue As String = String.Empty
            Dim strGet As String = String.Empty

            ' Builds the procedure name followed by four quoted arguments in the order sender,
            ' process value, action, process name. Each embedded single quote is doubled so it
            ' stays inside its SQL string literal; for example O'Hara is sent as 'O''Hara'.
            Dim strSql As String = "usp_EAI_Get_Transform_ProcessRule '" + Replace(Sender, "'", "''") + "', '" + Replace(ProcessVal, "'", "''") + "','" + Replace(ProcessAct, "'", "''") + "','" + Replace(ProName, "'", "''") + "'"

            ' The connection comes from the connection string named ConDB_APS in the application
            ' configuration.
            ds = DB.funReturnDataSet(ConstStr, strSql)

            ' Only the first row is used; any further rows are ignored.
            If ds.Tables(0).Rows.Count > 0 Then

                ProcessValue = ds.Tables(0).Rows(0)("Process_Value")
                ProcessName = ds.Tables(0).Rows(0)("Process_Name")

            End If

        Catch ex As Exception
            ' The message is evaluated and discarded, so failures never reach the caller.
            ex.Message.ToString()
        Finally

            DB = Nothing

        End Try

    End Sub

    'return recurively the value of Claim No
    Public Function RecursiveClaimNo(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strVal As String = String.Empty
        Dim strOut As String = String.Empty
        Dim intC As Integer
        Dim intCount As Integer
        Dim strCheck As String()
        Dim strStatus As String()
        Dim ListPath As List(Of String)
        Dim dData As String
        Dim strValue As String
        Dim intLen As Integer
        Dim strCond As String()
        Dim strXpath As String
        Dim strSC As String
        Dim intB As Integer

        ' The rule is split on '#'. Part 0 is a comma list whose field 1 is the path of a status
        ' node, part 1 is the path of the value node, and part 2 is a literal prefix. Parts 3
        ' onward are rules of the form "status,start,length". There is no Try block, so a short
        ' rule string or an out-of-range Substring throws to the caller.
        intC = xPath.Split("#").Length
        strCheck = xPath.Split("#")
        strXpath = String.Empty
        strSC = strCheck(0)
        intCount = strSC.Split(",").Length
        strCond = strSC.Split(",")

        ' Missing status or value nodes leave strVal and strOut empty instead of throwing.
        If Not xDOC.SelectSingleNode("//" + strCond(1)) Is Nothing Then
            strVal = xDOC.SelectSingleNode("//" + strCond(1)).InnerText
        End If

        If Not xDOC.SelectSingleNode("//" + strCheck(1)) Is Nothing Then
            strOut = xDOC.SelectSingleNode("//" + strCheck(1)).InnerText
        End If

        ListPath = New List(Of String)

        For intB = 3 To strCheck.Length - 1
            ListPath.Add(strCheck(intB))
        Next

        ' Trace: status "C", value "AB12345", prefix "PRE", rules "O,2,3" then "C,1,". The first
        ' rule misses and sets "PREAB12345". The second matches, and its empty length takes
        ' Substring(1), giving "PREB12345".
        For Each XData In ListPath

            intLen = XData.Split(",").Length
            strStatus = XData.Split(",")

            ' The first rule whose status equals the node text wins and ends the loop. Every
            ' non-matching rule resets the result to prefix plus the whole value, so with no match
            ' that fallback stands; with no rules at all the result is "".
            If strVal = strStatus(0) Then
                ' A rule must have three comma fields, since strStatus(2) is read even when the
                ' length field is meant to be blank.
                If String.IsNullOrEmpty(strStatus(2)) Then
                    strXpath = strCheck(2) + strOut.Substring(strStatus(1))
                Else
                    strXpath = strCheck(2) + strOut.Substring(strStatus(1), strStatus(2))
                End If
                Exit For
            Else

                strXpath = strCheck(2) + strOut
            End If

        Next

        Return strXpath


    End Function

    Public Function ReturnIfNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = ""
        Dim strElem As String()
        Dim intC As Integer
        Dim strCon As String
        Dim strVal As String
        Dim strLen As String
        Dim strStatus As String
        Dim strAssign As String
        Dim strCheck As String = ""
        Dim strRet As String = ""
        Dim strMessage As String
        Dim intLen As Integer
        Dim intAdd As Integer
        Dim intLen2 As Integer
        Dim intLen3 As Integer
        Dim intLen4 As Integer
        Dim intLen5 As Integer
        Dim strConX As String
        Dim strXP As String
        Dim strXP2 As String
        Dim strXP3 As String
        Dim intCount As Integer
        Dim gwDelimiterArr As String()
        Dim intDelimiterLength As Integer
        Dim intBCount As Integer
        Dim strDS As DataSet
        Dim intBreak As Integer
        Dim strDescS As String
        Dim intLen6 As Integer
        Dim intLen7 As Integer


        Dim strImp As String
        Dim strImpAct As String
        Dim gwDelimiterArr3 As String()

        Try

            ' Field 1 is the tested node and field 2 the operator. Field 3 is a comparison value
            ' or length, field 4 a result (literal or path depending on the branch), field 5 a
            ' mode or path, field 6 the fallback. Fields 7 to 9 feed the database lookups.
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intAdd = 0 To intC - 1
                strElem(intAdd) = xPath.Split(",")(intAdd)
            Next

            strCon = strElem(2)
            ' Field 5 is read before any branch, so a rule with fewer than six fields throws here
            ' and the method returns "".
            strImp = strElem(5)

            strCheck = ""
            strRet = ""

            If strCon = "=" Or strCon = "YN" Then

                Try
                    ' Check if Sender value exists
                    ' Get the Sender value
                    If strElem(1).Contains("?code?") Then
                        ' A trailing "?code?" (six characters) is cut off after TrimEnd, and the
                        ' "code" attribute of that element is read instead of its text:
                        ' "SENDER?code?" reads the code attribute of //SENDER.
                        strRet = "//" & strElem(1).Substring(0, strElem(1).TrimEnd.Length - 6)
                        strCheck = xDOC.SelectSingleNode(strRet).Attributes.GetNamedItem("code").Value
                    Else
                        strCheck = xDOC.SelectSingleNode("//" & strElem(1)).InnerText
                    End If

                Catch ex As Exception
                    ' A missing node or attribute becomes "", which is then compared like any
                    ' other value.
                    strCheck = ""
                End Try

                ' Example "IF,A/B,=,X,Yes,,No": if A/B holds "X" the result is "Yes". Otherwise
                ' the else branch below returns "No".
                If strCheck = strElem(3) And strCon <> "YN" Then
                    strOut = strElem(4)
                ElseIf strCon = "YN" Then
                    ' Get's the value counts
                    Try
                        intBreak = xDOC.SelectSingleNode("//" & strElem(1)).InnerText.Length
                    Catch ex As Exception
                        intBreak = 0
                    End Try

                    ' YN compares the text length of the tested node with field 3 numerically, and
                    ' a missing node counts as length 0. So field 3 = 0 gives field 4 whenever the
                    ' node has any text, and field 6 otherwise.
                    If intBreak > strElem(3) Then
                        strOut = strElem(4)
                    Else
                        strOut = strElem(6)
                    End If
                Else
                    Try
                        ' On an "=" mismatch, a field 6 containing a slash is treated as a path
                        ' and its text is returned. Without a slash it is returned as a literal; a
                        ' missing path gives "".
                        If strElem(6).Contains("/") Then
                            strOut = xDOC.SelectSingleNode("//" & strElem(6)).InnerText
                        Else
                            strOut = strElem(6)
                        End If
                    Catch ex As Exception
                        strOut = ""
                    End Try

                End If

            ElseIf strCon = "<>" Then

                Try
                    ' Check if Sender value exists
                    If strElem(1).Contains("?code?") Then
                        strRet = "//" & strElem(1).Substring(0, strElem(1).TrimEnd.Length - 6)
                        strCheck = xDOC.SelectSingleNode(strRet).Attributes.GetNamedItem("code").Value
                    Else
                        strCheck = xDOC.SelectSingleNode("//" & strElem(1)).InnerText
                    End If

                Catch ex As Exception
                End Try

                Try
                    ' Check if Sender value exists
                    strRet = xDOC.SelectSingleNode("//" & strElem(5)).InnerText
                Catch ex As Exception
                    strRet = ""
                End Try

                ' A missing tested node leaves strCheck at its initial "", so it counts as
                ' different unless field 3 is empty too. Equal values fall back to the text of
                ' node field 5 when that text is non-empty, else to literal field 6.
                If strCheck <> strElem(3) Then
                    strOut = strElem(4)
                ElseIf strRet <> "" Then
                    strOut = xDOC.SelectSingleNode("//" & strElem(5)).InnerText
                Else
                    strOut = strElem(6)
                End If


            ElseIf strCon = ">" Or strImp = "FF" Or strImp = "LF" Then

                Try
                    ' Check for existence

                    intLen = xDOC.SelectSingleNode("//" & strElem(1)).InnerText.Length
                Catch ex As Exception

                End Try

                Try
                    ' Check for existence
                    strCheck = xDOC.SelectSingleNode("//" & strElem(4)).InnerText
                Catch ex As Exception

                End Try

                ' When the tested node's text is longer than field 3, that text itself is the
                ' result. intLen stays 0 for a missing node, so the mode checks below then decide.
                If intLen > strElem(3) Then
                    strOut = xDOC.SelectSingleNode("//" & strElem(1)).InnerText
                ElseIf strImp = "FF" And strCheck <> "" Then


                    ' FF returns a single word whole. Otherwise it returns everything before the
                    ' last space with double quotes removed: "Mary Ann Lee" gives "Mary Ann".
                    If xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Split(" ").Length = 1 Then
                        strOut = xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Split(" ")(0).ToString
                    Else
                        strOut = Replace(xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Substring(0, xDOC.SelectSingleNode("//" & strElem(4)).InnerText.LastIndexOf(" ")), Chr(34), "")
                    End If
                ElseIf strImp = "LF" And strCheck <> "" Then

                    ' LF needs at least three words: "Mary Ann Lee" gives "Lee", while "Ann Lee"
                    ' leaves the result empty.
                    If xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Split(" ").Length > 2 Then
                        strOut = Replace(xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Substring(xDOC.SelectSingleNode("//" & strElem(4)).InnerText.LastIndexOf(" ") + 1), Chr(34), "")
                    End If

                ElseIf strImp <> "FF" And strImp <> "LF" And strImp <> "MF" Then
                    If strElem(6) <> "" Then
                        ' if value not equal then check the length of the value
                        If xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Length > strElem(6) Then
                            strOut = strCheck
                        End If
                    Else
                        strOut = strCheck
                    End If

                ElseIf strImp = "MF" And strCheck <> "" Then
                    ' MF needs only two words: "Ann Lee" gives "Lee".
                    If xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Split(" ").Length >= 2 Then
                        strOut = Replace(xDOC.SelectSingleNode("//" & strElem(4)).InnerText.Substring(xDOC.SelectSingleNode("//" & strElem(4)).InnerText.LastIndexOf(" ") + 1), Chr(34), "")
                    End If

                End If
            ElseIf strCon = "LK" Then
                ' LK applies only when the field 1 node exists; otherwise the result stays "".
                If Not xDOC.SelectSingleNode("//" & strElem(1)) Is Nothing Then
                    strVal = xDOC.SelectSingleNode("//" & strElem(1)).InnerText
                    strStatus = String.Empty ' Variable for Result1
                    strAssign = String.Empty ' Variable for Result2

                    If strVal = strElem(3) Then

                        intBreak = 0

                        ' Check if 5th value having an null value
                        ' if no value on 5th node of the Config XML.
                        If Not String.IsNullOrEmpty(strElem(5)) Then
                            ' Field 5 is split on '|' into two markers. Both markers are read, and
                            ' the field 6 path must match at least two nodes; otherwise an index
                            ' throws and the whole method returns "".
                            intBreak = strElem(5).Split("|").Length
                            gwDelimiterArr = New String(intBreak - 1) {}
                            For intBCount = 0 To intBreak - 1
                                gwDelimiterArr(intBCount) = strElem(5).Split("|")(intBCount)
                            Next

                            ' Example: markers "S|A" with node texts "S|Open" and "A|Team1" give
                            ' strStatus "Open" and strAssign "Team1", each taken after the first
                            ' pipe.
                            If xDOC.SelectNodes("//" & strElem(6)).Item(0).InnerText.Contains(gwDelimiterArr(0)) Then
                                strStatus = xDOC.SelectNodes("//" & strElem(6)).Item(0).InnerText.Split("|")(1)
                            End If

                            If xDOC.SelectNodes("//" & strElem(6)).Item(1).InnerText.Contains(gwDelimiterArr(1)) Then
                                strAssign = xDOC.SelectNodes("//" & strElem(6)).Item(1).InnerText.Split("|")(1)
                            End If
                        End If

                        ' Get the Return Value from Database
                        GetProcessRules(strElem(7), strAssign, strElem(8), "")
                        ' The lookup used field 7 as sender, strAssign as process value and field
                        ' 8 as action. On a hit the result is field 9, then the status, then
                        ' ProcessName; a miss gives "".
                        If ProcessName IsNot Nothing Then
                            strOut = strElem(9) + strStatus + ProcessName
                        Else
                            strOut = String.Empty
                        End If

                    Else
                        ' When field 1's text differs from field 3, field 4 is read as a path; a
                        ' missing node throws and gives "".
                        strOut = xDOC.SelectSingleNode("//" & strElem(4)).InnerText
                    End If
                End If

            ElseIf strCon = "CH" Then
                ' CH applies only when node field 4 exists; otherwise the result stays "".
                If Not xDOC.SelectSingleNode("//" & strElem(4)) Is Nothing Then

                    ' Put in Array the Values
                    intCount = strElem(5).Split("@").Length
                    ' Field 5 holds '@'-separated codes. VB's Or evaluates both sides, so at least
                    ' two codes are required; the third is read only when neither of the first two
                    ' matches. The node text is upper-cased before comparing, so codes must be
                    ' upper case to match.
                    gwDelimiterArr3 = New String(intCount - 1) {}
                    For intDelimiterLength = 0 To intCount - 1
                        gwDelimiterArr3(intDelimiterLength) = strElem(5).Split("@")(intDelimiterLength).ToString
                    Next

                    strImpAct = xDOC.SelectSingleNode("//" & strElem(4)).InnerText

                    If strImpAct <> "" Then
                        strImpAct = UCase(strImpAct)
                    End If

                    Dim db As New clsDBcalls

                    If strImpAct = gwDelimiterArr3(0) Or strImpAct = gwDelimiterArr3(1) Then
                        ' The upper-cased field 4 text itself becomes the process value, with
                        ' field 6 as sender and field 7 as action.
                        GetProcessRules(strElem(6), strImpAct, strElem(7), "")
                        If Not ProcessName Is Nothing Then
                            strOut = ProcessName
                        Else
                            strOut = ""
                        End If
                    ElseIf strImpAct = gwDelimiterArr3(2) Then
                        ' For the third code, the upper-cased text of node field 1 is looked up
                        ' instead. A missing node, empty text or lookup miss leaves "".
                        If Not xDOC.SelectSingleNode("//" & strElem(1)) Is Nothing Then
                            strDescS = xDOC.SelectSingleNode("//" & strElem(1)).InnerText
                            If strDescS <> "" Then
                                strDescS = UCase(strDescS)
                                GetProcessRules(strElem(6), strDescS, strElem(7), "")
                                If Not ProcessName Is Nothing Then
                                    strOut = ProcessName
                                End If
                            Else
                                strOut = ""
                            End If
                        End If
                    End If
                End If

            End If

            Return strOut

        Catch ex As Exception

        End Try

        Return strOut


    End Function

    Public Function ReturnAssignedNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty

        Try
            log = New clsLog4Net
            ' Field 1 is the node, field 2 a zero-based start, field 3 a length, field 4 the text
            ' to find and field 5 its replacement. "ABC-123" with "X,N,0,5,-,/" gives "ABC-1" and
            ' then "ABC/1".
            If Not xDOC.SelectSingleNode("//" & xPath.Split(",")(1)) Is Nothing Then
                If xDOC.SelectSingleNode("//" & xPath.Split(",")(1)).InnerText <> "" Then
                    Dim strData As String = xDOC.SelectSingleNode("//" & xPath.Split(",")(1)).InnerText
                    Dim sIndex As Integer = xPath.Split(",")(2)
                    Dim sLen As Integer = xPath.Split(",")(3)
                    Dim sOld As String = xPath.Split(",")(4)
                    Dim sNew As String = xPath.Split(",")(5)
                    ' A start plus length past the end throws, as does an empty field 4 in
                    ' String.Replace; both end in "". Because fields are comma-split, neither the
                    ' search nor the replacement text can contain a comma.
                    Dim sOrig As String = strData.Substring(sIndex, sLen)
                    strOut = sOrig.Replace(sOld, sNew)
                End If
            End If
        Catch ex As Exception
        End Try

        Return strOut


    End Function

    Public Function ReturnConcatenatedNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim strBuild As StringBuilder
        Dim strVal As String
        Dim intCount As Integer

        Try
            log = New clsLog4Net

            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}

            strBuild = New StringBuilder

            ' Begin With Index 1 
            ' Index 0 = (command)
            For intCount = 1 To intC - 1
                ' "-" and "|" are copied as separators; every other field is a path.
                ' "CAT,FIRST,-,LAST" with Ann and Lee gives "Ann-Lee".
                If xPath.Split(",")(intCount) <> "-" And xPath.Split(",")(intCount) <> "|" Then
                    strVal = String.Empty
                    ' A missing node contributes nothing instead of aborting the whole
                    ' concatenation.
                    Try
                        strVal = xDOC.SelectSingleNode("//" & xPath.Split(",")(intCount)).InnerText
                    Catch ex As Exception

                    End Try
                    strBuild.Append(strVal)
                Else
                    strBuild.Append(xPath.Split(",")(intCount))
                End If
            Next

            strOut = strBuild.ToString

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    Public Function ReturnConcatenatedNodeNew(ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim strBuild As StringBuilder
        Dim intCount As Integer

        Try
            ' intC is the index of the last field, so fields 1 through last are appended with the
            ' commas dropped. "CC,AB,CD" gives "ABCD", and a command-only string gives "".
            intC = xPath.Split(","c).Length - 1
            strElem = New String(intC - 1) {}

            strBuild = New StringBuilder

            ' Begin With Index 1 
            ' Index 0 = (command)
            For intCount = 1 To intC
                strBuild.Append(xPath.Split(","c)(intCount))
            Next

            strOut = strBuild.ToString

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    Public Function ReturnMultipleIfNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String, Optional intC As Integer = 1)

        Dim strOut As Object = String.Empty
        Dim strIF As String()
        Dim strMsg As String()
        Dim al As ArrayList = New ArrayList()
        Dim iPos As Integer = 0
        Dim sVal As String
        Dim sIf As String = ""
        Dim sMsg As String = ""
        Dim y As String
        Dim xVal As Integer
        Dim tMsg As String()
        Dim xVal2 As Integer = 1
        Dim ab As Integer
        Dim iSize As Integer



        Try
            log = New clsLog4Net
            ' ReturnMultipleIfElement expands the first starred segment of field 1 into an array
            ' of paths. Its Object result is cast to String(), which fails into "" if expansion
            ' failed.
            strIF = CType(ReturnMultipleIfElement(xDOC, xPath.Split(",")(1)), String())
            xVal = strIF.Length
            For i = 0 To xVal - 1
                ' A path still containing '*' came from a pattern with more than one starred
                ' segment. It is expanded again and the new array goes to the front of al.
                ' Otherwise strIF itself is added once, since Contains compares array references.
                ' al therefore holds string arrays, not strings.
                If strIF(i).Contains("*") Then
                    If al.Count > 0 Then
                        al.Insert(0, ReturnMultipleIfElement(xDOC, strIF(i)))
                    Else
                        al.Add(ReturnMultipleIfElement(xDOC, strIF(i)))
                    End If
                Else
                    If Not al.Contains(strIF) Then
                        al.Add(strIF)
                    End If
                End If

            Next

            ' xVal2 is the product of the alternative counts of every starred segment, e.g.
            ' "A/B*C/D*E*F" gives 2 x 3 = 6 slots in tMsg.
            For i2 = 0 To xPath.Split(",")(1).Split("/").Length - 1
                If xPath.Split(",")(1).Split("/")(i2).Contains("*") Then
                    xVal2 = xVal2 * xPath.Split(",")(1).Split("/")(i2).Split("*").Length
                End If
            Next

            ReDim tMsg(xVal2 - 1)

            For Each ss As String() In al

                iSize = ss.Length

                ' Field 3 is compared numerically. Once sIf's length equals it, the remaining
                ' arrays are skipped; since sIf starts empty, field 3 = 0 skips everything and
                ' returns "".
                If sIf.Length <> xPath.Split(",")(3) Then

                    For ab = 0 To iSize - 1
                        tMsg(iPos) = ss(ab)
                        iPos = iPos + 1

                        If Not xDOC.SelectSingleNode("//" & ss(ab)) Is Nothing Then

                            ' VB's And binds tighter than Or. A node is therefore taken when sMsg
                            ' is still empty, or when its text is longer than field 3 and no value
                            ' is held yet. The first existing node is thus always taken.
                            If (xDOC.SelectSingleNode("//" & ss(ab)).InnerText.Length > xPath.Split(",")(3) And sIf = "" Or sMsg = "") Then
                                sIf = xDOC.SelectSingleNode("//" & ss(ab)).InnerText
                                ' The message path is the value path with every occurrence of
                                ' field 6 replaced by field 4. A missing message node throws and
                                ' the method returns "".
                                sMsg = xDOC.SelectSingleNode("//" & ss(ab).Replace(xPath.Split(",")(6), xPath.Split(",")(4))).InnerText
                            End If

                        End If

                    Next

                End If

            Next

            ' Example "MIF,A/B*C/VAL,x,1,MSG,:,VAL": if A/B/VAL holds "E1" and A/B/MSG holds
            ' "Bad", the result is "Bad:E1".
            If sIf.Length > 0 Then
                strOut = sMsg & xPath.Split(",")(5) & sIf
            Else
                strOut = String.Empty
            End If


        Catch ex As Exception
        End Try

        Return strOut

    End Function

    Public Function ReturnMultipleIfElement(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String, Optional intC As Integer = 1)

        Dim strOut As Object = String.Empty
        Dim strCount2 As Integer = 1
        Dim strCount As Integer = 0
        Dim xIf As String
        Dim xIdx As String
        Dim sStat As String
        Dim sPath As String()
        Dim intLen As Integer
        Dim strConcat As New StringBuilder
        Dim strCC As String()
        Dim strPath2 As String()

        Try
            log = New clsLog4Net
            ' Breakdown into segments of path
            ' /Path/Path2/Path3
            ' Will result for 3 segment of xpath

            intLen = xPath.Split("/").Length
            ' One slot per '/' segment; a leading '/' produces an empty first segment.
            sPath = New String(intLen - 1) {}

            ' Start of XPath and load it up in the array
            For i = 0 To intLen - 1
                sPath(i) = xPath.Split("/")(i)

                ' Let's perform check on each within the path
                ' Check for Asterisk as signifier for conditional statement
                If sPath(i).Contains("*") And sStat <> "Y" Then

                    ' Let's add in variable for class handling of multiple element checking.
                    strCount = strCount + 1

                    ' Shows How many Asterisk are there on the xPath
                    strCount2 = sPath(i).Split("*").Length

                    ' Load up the collection of the index position of the element with asterisk value
                    xIdx = i.ToString()
                    'initialize the dynamic array for patten override of Patt1 to Patt2
                    strConcat.Append(i)
                    ' Only the first starred segment is marked; sStat makes later starred segments
                    ' pass through unchanged for the caller to expand. The marked segment is
                    ' written into strConcat as its index, so "A/B*C/D" becomes "A/1/D" with xIdx
                    ' "1".
                    sStat = "Y"
                Else
                    strConcat.Append(sPath(i))
                End If

                If i <> intLen - 1 Then
                    strConcat.Append("/")
                End If

            Next

            ' One slot per alternative in the marked segment, or a single slot when no segment has
            ' a star.
            strPath2 = New String(strCount2 - 1) {}

            ' Added up all possible values created from the dynamic element of xPath
            ' with asterisk values.
            For i As Integer = 0 To strCount2 - 1

                ' Perform check to see if there's actually storage position set for the 
                ' element with the asterisk value.
                If xIdx <> "" Then
                    ' Each alternative is put back at the marked index, giving "A/B/D" and
                    ' "A/C/D". With no star, xIdx stays Nothing, which VB treats as equal to "",
                    ' so the single slot stays Nothing.
                    Dim sSeg As String() = strConcat.ToString.Split("/")
                    sSeg(xIdx) = sPath(xIdx).Split("*")(i)
                    strPath2(i) = String.Join("/", sSeg)
                End If

            Next

            ' The result is a String() on success and String.Empty on failure, which is why the
            ' return type is Object.
            strOut = strPath2

        Catch ex As Exception
        End Try

        Return strOut
    End Function

    Public Function ReturnSplitSpecificValue(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)
        Dim strVal As String
        Dim strOut As Object = String.Empty
        Dim snodeVal As String

        Try
            log = New clsLog4Net
            ' Field 1 is the node, field 2 the delimiter and field 3 a one-based position.
            ' InnerXml returns markup, so escaped characters stay escaped.
            snodeVal = xDOC.SelectSingleNode("//" & xPath.Split(",")(1)).InnerXml
            If snodeVal <> "" Then
                If snodeVal.Contains(xPath.Split(",")(2)) Then
                    ' "A;B;C" with position 2 gives "B". Position 0, or one past the number of
                    ' parts, throws and leaves "".
                    strVal = snodeVal.Split(xPath.Split(",")(2))(xPath.Split(",")(3) - 1)

                    strOut = strVal
                End If
            End If
        Catch ex As Exception
        End Try
        Return strOut

    End Function

    Public Function ReturnMiscellaniousCheck(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strXmlChecker As String
        Dim strCheck As String()
        Dim intC As Integer
        Dim intCounter As Integer

        Try
            log = New clsLog4Net
            ' Only fields 1, 3, 4, 5, 7, 8 and 9 are read, so the rule needs at least ten fields
            ' or it returns "".
            intC = xPath.Split(",").Length

            strCheck = New String(intC - 1) {}

            ' Place it in array and parse every value for 
            ' readable command assignment for Manipulation
            ' of data.
            For intCounter = 0 To intC - 1
                strCheck(intCounter) = xPath.Split(",")(intCounter)
            Next

            'Xml Value to be check
            strXmlChecker = xDOC.SelectSingleNode("//" & strCheck(1)).InnerXml

            ' Perform check value for return node manipulation
            If strXmlChecker.Length > strCheck(3) Then
                ' Text of node field 1 longer than field 3 gives field 4. Otherwise, InnerXml of
                ' node field 5 equal to field 7 gives field 8, and anything else gives field 9. A
                ' missing node aborts with "".
                strOut = strCheck(4)
            ElseIf xDOC.SelectSingleNode("//" & strCheck(5)).InnerXml = strCheck(7) Then
                strOut = strCheck(8)
            Else
                strOut = strCheck(9)
            End If


        Catch ex As Exception
        End Try


        Return strOut

    End Function

    Public Function ValidateErrorMessage(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strData As String

        Try
            log = New clsLog4Net
            ' When //error has empty text, the first transactionError element is removed from the
            ' caller's document and "" is returned; later steps see that removal. Otherwise the
            ' InnerXml of node field 1 is returned. A missing error or transactionError element
            ' gives "".
            If xDOC.SelectSingleNode("//error").InnerText = "" Then
                Dim strError As XmlNode = xDOC.SelectSingleNode("//transactionError")
                strError.ParentNode.RemoveChild(strError)
            Else
                strData = xDOC.SelectSingleNode("//" & xPath.Split(",")(1)).InnerXml
                strOut = strData
            End If
        Catch ex As Exception
        End Try


        Return strOut

    End Function

    Public Function ReturnConcatenatedResponses(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strData As String = String.Empty
        Dim strCheck As String()
        Dim sLen As Integer

        Try
            log = New clsLog4Net
            ' Only literal fields are used; the document is never read. Any "$*$" in a field
            ' becomes a pipe.
            sLen = xPath.Split(",").Length
            strCheck = New String(sLen - 1) {}
            For i = 0 To sLen - 1
                strCheck(i) = xPath.Split(",")(i)
                If strCheck(i).Contains("$*$") Then
                    strCheck(i) = strCheck(i).Replace("$*$", "|")
                End If
            Next

            ' Example "R,PRE-,A,A,yes,no" gives "PRE-yes". If the chosen field is empty, the
            ' prefix is dropped too and "" is returned.
            If strCheck(2) = strCheck(3) Then
                strData = strCheck(4)
            Else
                strData = strCheck(5)
            End If

            If strData <> "" Then
                strOut = strCheck(1) & strData
            End If

        Catch ex As Exception
        End Try


        Return strOut

    End Function

    Public Function ReturnCocatConstandXMLValue(ByRef xDoc As XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim strBuild As StringBuilder
        Dim intCount As Integer
        Dim strVal As String

        Try
            log = New clsLog4Net

            ' A field containing "$*$" is a literal with that marker removed; any other field is a
            ' path. Each piece gets a trailing space, so "C,$*$Mr,NAME" with Ann gives "Mr Ann ".
            ' A missing node aborts the whole result to "".
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}

            strBuild = New StringBuilder

            ' Begin With Index 1 
            ' Index 0 = (command)
            For intCount = 1 To intC - 1

                strVal = String.Empty
                strElem(intCount) = xPath.Split(",")(intCount)

                If strElem(intCount).Contains("$*$") Then
                    strVal = strElem(intCount).Replace("$*$", "")
                    strBuild.Append(strVal & " ")
                Else
                    strBuild.Append(xDoc.SelectSingleNode("//" & strElem(intCount)).InnerText & " ")
                End If

            Next

            strOut = strBuild.ToString

        Catch ex As Exception
        End Try

        Return strOut

    End Function

#Region "DB Calls"

    Public Function ReturnValueFromTable(ByRef xDoc As XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim ds As DataSet
        Dim DB As clsDBcalls
        Dim strDB As String
        Dim strGet As String

        Try
            log = New clsLog4Net

            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            strGet = String.Empty
            DB = New clsDBcalls

            Try
                Dim strReturnCond() As String
                ' With "#c#" in field 5, the constant is the text between the first and second
                ' "#c#" in the whole rule string, so it may include later commas:
                ' "T,a,b,SND,ACT,#c#ABC" gives "ABC". Otherwise field 5 is a path.
                If strElem(5).Contains("#c#") Then

                    strReturnCond = New String(0) {"#c#"}
                    strGet = xPath.Split(strReturnCond, StringSplitOptions.None)(1)

                Else

                    strGet = xDoc.SelectSingleNode("//" & strElem(5)).InnerText
                End If

                If strGet <> "" Then
                    ' Field 3 is the sender and field 4 the action. The value is passed as process
                    ' name with an empty process value, and ProcessValue is returned, or "" on a
                    ' miss. An empty value skips the lookup and returns "".
                    GetProcessRules(strElem(3), "", strElem(4), strGet)
                    If ProcessValue IsNot Nothing Then
                        strOut = ProcessValue
                    Else
                        strOut = ""
                    End If
                End If

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

        Return strOut

    End Function

    Public Function ReturnValueFromDataset(ByRef globalDataset As DataSet, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer

        Try

            log = New clsLog4Net
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' Takes the first row of the first table, column named by field 1, and returns the
            ' cell unconverted. A Nothing dataset, or a missing table, row or column, gives "".
            If Not globalDataset Is Nothing Then
                strOut = globalDataset.Tables(0).Rows(0)(strElem(1))
            End If
        Catch ex As Exception
            strOut = ""
        End Try

        Return strOut

    End Function

    Public Function ReturnSplitSpecificValueFromDataset(ByRef globalDataset As DataSet, ByRef xPath As String)
        Dim strOut As Object = String.Empty
        Dim strVal As String
        Dim strElem As String()
        Dim intC As Integer
        Dim intCount As Integer

        Try
            log = New clsLog4Net
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' Field 2 is the delimiter and field 3 a zero-based index, unlike
            ' ReturnSplitSpecificValue: "A;B;C" with 1 gives "B".
            strVal = globalDataset.Tables(0).Rows(0)(strElem(1))
            If strVal <> "" Then
                If strVal.Contains(strElem(2)) Then
                    strOut = strVal.Split(strElem(2))(strElem(3))

                End If
            End If
        Catch ex As Exception
        End Try
        Return strOut

    End Function

    Public Function ReturnValueFromConfig(ByRef xDoc As XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim ds As DataSet
        Dim DB As clsDBcalls
        Dim strDB As String
        Dim strGet As String

        Try
            log = New clsLog4Net

            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            DB = New clsDBcalls

            ' The node text is the appSettings key. An unknown key yields Nothing, ToString
            ' throws, and "" is returned.
            strDB = xDoc.SelectSingleNode("//" & strElem(1)).InnerText

            strOut = Configuration.ConfigurationManager.AppSettings(strDB).ToString


        Catch ex As Exception

        End Try

        Return strOut

    End Function

    Public Function ReturnDateTimeFormat(ByRef xDoc As XmlDocument, ByRef xPath As String)

        Dim strOut As Object = ""
        Dim strElem As String()
        Dim intC As Integer
        Dim dtDate As DateTime

        Try
            log = New clsLog4Net

            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' CDate parses with the current culture; missing or unparseable text gives "". The
            ' output uses the same layout as ReturnConstantNode's default.
            dtDate = CDate(xDoc.SelectSingleNode("//" & strElem(1)).InnerText)
            strOut = dtDate.ToString("yyyy-MM-ddTHH:mm:ss.fff")

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    Public Function ReturnAddedNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        ' "0.00" is returned when the total is zero or any step fails, such as a missing node or
        ' non-numeric text, because strOut is set only after the loop.
        Dim strOut As Object = "0.00"
        Dim strElem As String()
        Dim intC As Integer
        Dim strBuild As StringBuilder
        Dim strVal As String
        Dim dblVal As Double
        Dim dblTotal As Double
        Dim intCount As Integer

        Try
            log = New clsLog4Net

            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}

            strBuild = New StringBuilder

            ' Begin With Index 1 
            ' Index 0 = (command)
            For intCount = 1 To intC - 1
                strVal = xDOC.SelectSingleNode("//" & xPath.Split(",")(intCount)).InnerText
                If strVal <> "" Then
                    dblVal = CDbl(strVal)
                Else
                    dblVal = CDbl("0.00")
                End If
                ' "ADD,A,B" with 1.5 and 2 gives "3.5". Default ToString is used, so a whole total
                ' of 3 gives "3", not "3.00".
                dblTotal = dblVal + dblTotal
            Next

            If dblTotal <> 0 Then
                strOut = dblTotal.ToString()
            End If

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    '' Return Value from Stored Procs
    Public Function ReturnValueFromStoredProcs(ByRef xDoc As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = ""
        Dim DB As New clsDBcalls()
        Dim ds As New DataSet
        Dim strSql As String
        Dim strSplitCS() As String = New String() {"CS*"}
        Dim strCSvalue As String
        Dim strElem As String()
        Dim intC As Integer

        Try
            ' Field 1 is the procedure name, and each later field is an argument. A field with the
            ' "CS*" prefix is a constant, taken as the text after that prefix; any other field is
            ' a node path. Quotes are doubled, and only arguments after the first are comma-led:
            ' "SP,usp_X,CS*abc,NODE" with NODE "v" gives "usp_X 'abc' , 'v' ".
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}

            For intCount = 0 To intC - 1

                If intCount = 1 Then
                    strSql = xPath.Split(",")(intCount)
                ElseIf intCount = 2 Then
                    If xPath.Split(",")(intCount).StartsWith("CS*") Then
                        strSql = strSql & " '" & Replace(xPath.Split(",")(intCount).Split(strSplitCS, StringSplitOptions.None)(1), "'", "''") & "' "
                    Else
                        strSql = strSql & " '" & Replace(xDoc.SelectSingleNode("//" & xPath.Split(",")(intCount)).InnerText, "'", "''") & "' "
                    End If

                ElseIf intCount > 2 Then
                    If xPath.Split(",")(intCount).StartsWith("CS*") Then
                        strSql = strSql & ", '" & Replace(xPath.Split(",")(intCount).Split(strSplitCS, StringSplitOptions.None)(1), "'", "''") & "' "
                    Else
                        strSql = strSql & ", '" & Replace(xDoc.SelectSingleNode("//" & xPath.Split(",")(intCount)).InnerText, "'", "''") & "' "
                    End If
                End If
            Next

            ' Unlike GetProcessRules, no connection string is passed here.
            ds = DB.funReturnDataSet(strSql)

            If Not ds.Tables(0) Is Nothing Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ' The first column of the first row is returned; no rows gives "".
                    strOut = ds.Tables(0).Rows(0).Item(0)
                End If
            End If

        Catch ex As Exception
        End Try

        Return strOut
    End Function

#End Region

#Region "Functions"

    ' will return Zipcode with Formatted value

    ' changes on 03022015
    Public Function ReturnZipCode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)
        Dim strOut As Object = String.Empty
        Dim strZipCode As String
        Dim xCode As String

        Try
            ' Field 1 is the node path; a missing node gives "".
            strZipCode = xDOC.SelectSingleNode("//" & xPath.Split(",")(1)).InnerText
            strZipCode = ReturnZipCodeFormated(strZipCode)
            strOut = strZipCode

        Catch ex As Exception

        End Try

        Return strOut

    End Function

    Public Function ReturnZipCodeFormated(ByRef strZipCode As String)
        Try
            ' By length: 9 digits become "12345-6789"; 8 or 10 and more keep the first five; 6
            ' becomes "ABC DEF"; any other length, including 7, is unchanged. The parameter is
            ' ByRef, so the caller's variable changes too.
            If strZipCode <> "" Then
                If strZipCode.Length > 7 Then
                    If strZipCode.Length = 9 Then
                        strZipCode = strZipCode.Substring(0, 5) & "-" & strZipCode.Substring(5, 4)
                    Else
                        strZipCode = strZipCode.Substring(0, 5)
                    End If
                Else
                    If strZipCode.Length = 6 Then
                        strZipCode = strZipCode.Substring(0, 3) & " " & strZipCode.Substring(3, 3)
                    End If
                End If
            End If
            Return strZipCode
        Catch ex As Exception

        End Try

    End Function

    ' triming/ reserve triming of string
    Public Function ReturnAssignedTrimNode(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)

        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim intCount As Integer

        Try

            ' Field 1 is the node, field 2 is "R" for right (anything else means left), and field
            ' 3 is the character count.
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' check value
            If xDOC.SelectSingleNode("//" & strElem(1)).InnerText <> "" Then

                'Changes March 9, 2015
                'Purpose of changes: to prevent transform to stop processing when there is mismatch in value and specfied substring length
                ' then if there is mismatch, then use the lenght of the string
                If strElem(3) > xDOC.SelectSingleNode("//" & strElem(1)).InnerText.Length Then
                    ' The count is clamped to the untrimmed length, and Left or Right is then
                    ' applied to the trimmed text: "  ABCDE" with R and 3 gives "CDE", and with L
                    ' gives "ABC".
                    strElem(3) = xDOC.SelectSingleNode("//" & strElem(1)).InnerText.Length
                End If

                If strElem(2) = "R" Then
                    strOut = Right(Trim(xDOC.SelectSingleNode("//" & strElem(1)).InnerText), strElem(3))
                Else
                    strOut = Left(Trim(xDOC.SelectSingleNode("//" & strElem(1)).InnerText), strElem(3))
                End If

            End If

        Catch ex As Exception

        End Try

        Return strOut

    End Function

    ' changes March 6, 2015
    ' return specific value based on the availability of the delimiter
    Public Function Returnvalue(ByRef xDOC As Xml.XmlDocument, ByRef xPath As String)
        Dim strOut As Object = String.Empty
        ' Read outside the Try, so a rule without a comma throws to the caller.
        Dim strElem As String = xPath.Split(",")(1)
        Dim strSection As String
        Dim strCode As String
        Dim strRet As String

        Try
            ' The form "SECTION|path" returns the section, a pipe, and the node text or code
            ' attribute; a missing node gives "".
            If strElem.Contains("|") Then

                strSection = strElem.Split("|")(0).ToString
                strCode = strElem.Split("|")(1).ToString
                If strCode.Contains("?code?") Then
                    ' Get the Sender value
                    strRet = "//" & strCode.Substring(0, strCode.TrimEnd.Length - 6)
                    strCode = xDOC.SelectSingleNode(strRet).Attributes.GetNamedItem("code").Value
                    strOut = strSection & "|" & strCode
                Else
                    strOut = strSection & "|" & xDOC.SelectSingleNode("//" & strCode).InnerText
                End If


            Else
                If strElem.Contains("?code?") Then
                    ' Get the Sender value
                    strRet = "//" & strElem.Substring(0, strElem.TrimEnd.Length - 6)
                    strElem = xDOC.SelectSingleNode(strRet).Attributes.GetNamedItem("code").Value
                    strOut = strElem
                Else
                    strSection = xDOC.SelectSingleNode("//" & strElem).InnerText
                    ' For this one path only the first three characters are returned. Shorter text
                    ' throws and gives "".
                    If strElem = "SALVAGE_BODY/SALVOR_INFO/SALVOR_ID" Then
                        'extract 1st 3 digits
                        strOut = strSection.Substring(0, 3)
                    Else
                        strOut = strSection
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        Return strOut

    End Function

    Public Function ReturnCheckCondition(ByRef xDoc As Xml.XmlDocument, ByRef xPath As String)

        Dim strElem As String()
        Dim intC As Integer
        Dim intAddCount As Integer
        Dim strConditionCheck As Object = String.Empty
        Dim iLoop As Boolean = True


        Try

            ' Field 1 is the mode; the remaining fields are values, and the last field is usually
            ' the result.
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intAddCount = 0 To intC - 1
                strElem(intAddCount) = xPath.Split(",")(intAddCount)
            Next

            If strElem(1) = "AND" Then
                ' The bound is computed once: intC - 2 And True, where True is -1, leaves intC -
                ' 2. The loop therefore covers fields 2 to the second-last, and iLoop only changes
                ' what the body does.
                For i = 2 To intC - 2 And iLoop = True
                    ' if element is value 0 then it is true
                    If iLoop = True And strElem(i) = 0 Then
                        strConditionCheck = strElem(intC - 1)
                    Else
                        iLoop = False
                        strConditionCheck = ""
                    End If
                Next
            ElseIf strElem(1) = "OR" Then
                For i = 2 To intC - 2 And iLoop = True
                    ' OR returns the last field if any non-empty field equals zero; otherwise "".
                    If strElem(i) <> "" Then
                        If strElem(i) = 0 Then
                            strConditionCheck = strElem(intC - 1)
                        End If
                    End If
                Next
            ElseIf strElem(1) = "ALL" Then
                For i = 2 To intC - 1 And iLoop = True
                    ' ALL includes the last field in its range and returns the first non-empty
                    ' value: "C,ALL,,B,Z" gives "B".
                    If strElem(i) <> "" And iLoop = True Then
                        strConditionCheck = strElem(i)
                        iLoop = False
                    End If
                Next
            ElseIf strElem(1) = "TS" Then
                ' TS: fields 2 and 3 both equal to 1 give field 5 alone; otherwise field 4, a
                ' space and field 5.
                If strElem(2) = 1 And strElem(3) = 1 Then
                    strConditionCheck = strElem(5)
                Else
                    strConditionCheck = strElem(4) & " " & strElem(5)
                End If

            ElseIf strElem(1) = "ANY" Then
                For i = 2 To intC - 1 And iLoop = True
                    ' ANY returns the last field when any field in the range, including the last
                    ' itself, is empty.
                    If strElem(i) = "" And iLoop = True Then
                        strConditionCheck = strElem(intC - 1)
                        iLoop = False
                    End If
                Next
            ElseIf strElem(1) = "ANYVALUE" Then
                For i = 2 To intC - 1 And iLoop = True
                    ' ANYVALUE pairs the first non-empty value with the last field:
                    ' "C,ANYVALUE,,X,Z" gives "X|Z", and if only the last is non-empty it gives
                    ' "Z|Z".
                    If strElem(i) <> "" And iLoop = True Then
                        strConditionCheck = strElem(i) & "|" & strElem(intC - 1)
                        iLoop = False
                    End If
                Next

            End If

        Catch ex As Exception
        End Try

        Return strConditionCheck

    End Function

    Public Function ReturnAbsoluteNode(ByRef xDoc As XmlDocument, ByRef xPath As String)

        Dim strOut As Object = ""

        Dim strElem As String()
        Dim intC As Integer
        Dim xVal As String
        Dim xDbl As Double
        Dim xRet As Double
        Dim xCond As String
        Dim xXPath As String

        Try
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' Field 1 is the operator, field 2 the threshold and field 3 the node. With "<",
            ' threshold 0 and value -12.5, the result is 12.5; ">" returns the value unchanged.
            ' Any other case gives "".
            xVal = xDoc.SelectSingleNode("//" & strElem(3)).InnerText
            xCond = strElem(1)

            If xVal <> "" Then
                xDbl = Convert.ToDouble(xVal)
                xRet = Convert.ToDouble(strElem(2))

                If xCond = ">" Then
                    If xDbl > xRet Then
                        strOut = xDbl
                    End If
                ElseIf xCond = "<" Then
                    If xDbl < xRet Then
                        strOut = Math.Abs(xDbl)
                    End If
                End If
            End If

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    Public Function ReturnMathCalculation(ByRef xDoc As XmlDocument, ByRef xVal As String)

        Dim strOut As Object = ""
        Dim intC As Integer
        Dim strExpression As StringBuilder
        Dim xResult As Object

        Try
            strExpression = New StringBuilder
            xResult = Nothing

            ' Fields 1 onward are joined with no separator, and "&COMMA&" restores literal commas:
            ' "M,(2+3),*4" becomes "(2+3)*4", which gives 20.
            intC = xVal.Split(",").Length

            For intCount = 1 To intC - 1
                strExpression.Append(xVal.Split(",")(intCount).Replace("&COMMA&", ","))
            Next

            xResult = EvalMathExpression(strExpression.ToString)

            ' A zero result, which EvalMathExpression also returns when compiling or running
            ' fails, gives "".
            If xResult <> 0d And xResult <> "Infinity" Then
                strOut = xResult
            End If

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    'this function will extarct Math opertations

    Function EvalMathExpression(ByVal command As String) As Double

        Dim objVBCodeProvider As VBCodeProvider = Nothing
        Dim objCompilerParameters As CompilerParameters = Nothing
        Dim objCompilerResults As CompilerResults = Nothing
        Dim objReflectionMethodInfo As MethodInfo = Nothing
        Dim source As String = String.Empty

        ' initialize value
        EvalMathExpression = 0

        Try
            'Evaluate Command
            objVBCodeProvider = New VBCodeProvider()
            ' The result starts at 0 and is replaced only after a successful compile and invoke.
            objCompilerParameters = New CompilerParameters()
            objCompilerParameters.GenerateExecutable = False
            objCompilerParameters.GenerateInMemory = True

            ' load class
            source = "Imports System" & Environment.NewLine & _
                  "Namespace EAI_Evaluate " & Environment.NewLine & _
                  "Public Class clsEvaluate" & Environment.NewLine & _
                  "Public Shared Function Evaluate() As Double " & Environment.NewLine & _
                  "Return " & command & vbCrLf & "End Function " & Environment.NewLine & _
                  "End Class " & Environment.NewLine & _
                  "End Namespace"

            ' The command text is inserted verbatim after Return in a Shared function of generated
            ' VB source. It must therefore be a single expression convertible to Double. Each call
            ' compiles and loads a new in-memory assembly.
            objCompilerResults = objVBCodeProvider.CompileAssemblyFromSource(objCompilerParameters, source)

            If objCompilerResults.Errors.Count > 0 Then
                Exit Function
            Else
                objReflectionMethodInfo = objCompilerResults.CompiledAssembly.GetType("EAI_Evaluate.clsEvaluate").GetMethod("Evaluate")
                ' The generated method is invoked through reflection with no instance or
                ' arguments. Runtime errors are caught by the bare Catch, leaving 0.
                EvalMathExpression = CDbl(objReflectionMethodInfo.Invoke(Nothing, Nothing))
            End If


        Catch
        Finally

            objReflectionMethodInfo = Nothing
            objCompilerResults = Nothing
            objCompilerParameters = Nothing
            objVBCodeProvider = Nothing

        End Try

    End Function

    'allow only letters and will discount number, special characters, signature, spaces
    Public Function ReturnLeaveAlphaNode(ByRef xDoc As XmlDocument, ByRef xPath As String)

        Dim strOut As Object = ""
        Dim strElem As String()
        Dim intC As Integer
        Dim strVal As String
        Dim strBuild As StringBuilder
        Dim intCounter As Integer

        Try
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}

            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' Char.IsLetter keeps any Unicode letter, so accented letters survive: "O'Neil 3rd"
            ' gives "ONeilrd". A missing node gives "".
            strVal = xDoc.SelectSingleNode("//" & strElem(1)).InnerText

            strBuild = New StringBuilder

            For intCounter = 0 To strVal.Length - 1
                If Char.IsLetter(strVal(intCounter)) = True Then
                    strBuild.Append(strVal(intCounter))
                End If
            Next

            strOut = strBuild.ToString

        Catch ex As Exception
        End Try

        Return strOut

    End Function

    Public Function ReturnTrimNode(ByRef strVal As String, ByRef XPath As String)
        Dim strOut As Object = String.Empty
        Dim strElem As String()
        Dim intC As Integer
        Dim intCount As Integer

        Try

            ' Same rules as ReturnAssignedTrimNode, applied to the passed string: only fields 2
            ' and 3 are used.
            intC = xPath.Split(",").Length
            strElem = New String(intC - 1) {}
            For intCount = 0 To intC - 1
                strElem(intCount) = xPath.Split(",")(intCount)
            Next

            ' check value
            If strVal <> "" Then

                'Changes March 9, 2015
                'Purpose of changes: to prevent transform to stop processing when there is mismatch in value and specfied substring length
                ' then if there is mismatch, then use the lenght of the string
                If strElem(3) > strVal.Length Then
                    strElem(3) = strVal.Length
                End If

                If strElem(2) = "R" Then
                    strOut = Right(Trim(strVal), strElem(3))
                Else
                    strOut = Left(Trim(strVal), strElem(3))
                End If

            End If

        Catch ex As Exception
        End Try


        Return strOut

    End Function

    'This function will attach the xmlnodeattibute to the parent node
    Public Function ReturnAttributeBinding(ByRef xmlDoc As Xml.XmlDocument, ByRef xPath As String, ByRef strValAttr As String)

        Dim strOut As Object = String.Empty
        ' The attribute name is field 1 of the text before the first '|'. It is read outside the
        ' Try, so a malformed rule throws to the caller.
        Dim strAttr As String = xPath.Split("|")(0).Split(",")(1)
        Dim xmlattrib As XmlAttribute

        Try
            ' ChildNodes(0).OwnerDocument is xmlDoc itself. A document with no nodes throws here,
            ' and the error is logged.
            xmlattrib = xmlDoc.ChildNodes(0).OwnerDocument.CreateAttribute(strAttr)
            xmlattrib.Value = strValAttr

            ' XmlAttributeCollection.Append replaces any existing root attribute of the same name.
            ' The effect is on xmlDoc; the method always returns "".
            xmlDoc.DocumentElement.Attributes.Append(xmlattrib)

        Catch ex As Exception
            If log Is Nothing Then
                log = New clsLog4Net
            End If
            log.LogInfo(xPath & "   " & ex.Message & " - " & ex.StackTrace)

        End Try

        Return strOut

    End Function

#End Region

End Class
