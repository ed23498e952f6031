' Turns XML documents into other XML shapes by following mapping rows read from the database,
' where each row pairs an element path with a prefixed value rule that FunctionToChooseFunction
' evaluates against the source document. TransformVendorConfirmationXml builds a confirmation
' under a placeholder root, then prunes empty nodes, strips the _RPTND name suffixes and renames
' the root. TransformXMLFile runs a mapping with the column roles swapped into a SALVAGE root.
' Branch rows fetched during the confirmation transform are kept in globalDataset, which the rule
' evaluator reads for dataset rules, so that lookup must come before those rules.
' CheckForSalvageResponse separately asks a stored procedure for a flag.
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Configuration

''' <summary>
''' The class keeps state between calls: globalDataset and Flag belong to each instance, and
''' globalSender is shared by every instance, so a call sees values left by earlier calls.
''' </summary>
Public Class BusinessRules
    ''' <summary>
    ''' Holds the branch rows fetched by TransformVendorConfirmationXml, or Nothing when that lookup
    ''' gives no rows or fails; FunctionToChooseFunction hands it to the DS*, SD*, ZS* and TS*
    ''' handlers. TransformXMLFile does not reset it, so its dataset rules see whatever the last
    ''' confirmation transform left.
    ''' </summary>
    Public globalDataset As DataSet
    Public globalAssignmentId As String
    Dim log As New EAI_Utils.clsLog4Net
    ''' <summary>
    ''' Shared across all instances; TransformXMLFile writes the sender here before any of its rules
    ''' is evaluated.
    ''' </summary>
    Public Shared globalSender As String
#Region "VENDOR CONFIRMATION"
    ''' <summary>
    ''' Result of the last CheckForSalvageResponse lookup; it keeps its old value when a later
    ''' lookup returns no rows or fails.
    ''' </summary>
    Private Flag As Boolean
    ''' <summary>
    ''' Builds the result in ConfirmationXmlDoc while rules read from ModifiedConfirmationXmlDoc,
    ''' the parsed input. process_name gives the target path and process_value the value rule; paths
    ''' are relative to the placeholder root DispositionStRq. An exception not caught by an inner
    ''' block ends the call with Nothing, since the return type is Object and no value is returned.
    ''' </summary>
    Public Function TransformVendorConfirmationXml(ConfirmationXml As String, Sender As String, outboundPathName As String, assign_id As String, Schema_Type As String)
        Dim ChildEl As XmlElement
        Dim dispositionvalue As String
        Dim ds_Mapping As DataSet
        Dim NextChild As Integer
        Dim SiblingSplit As Integer
        Dim dbCalls As EAI_Utils.clsDBcalls
        Dim row As DataRow
        Dim SiblingPathCount As Integer
        Dim strMappingQuery As String
        Dim XPath As String
        Dim ParentName As String
        Dim ChildName As String
        Dim SiblingPath As String
        Dim SiblingValue As String

        Dim ConfirmationXmlDoc As New XmlDocument
        Dim ModifiedConfirmationXmlDoc As New XmlDocument
        Dim strConAPS As String
        Dim branchCode As Integer
        Dim sqlcmd As String
        Try
            strConAPS = ConfigurationManager.ConnectionStrings("ConDB_APS").ToString()
            dbCalls = New EAI_Utils.clsDBcalls
            ' With no resolver, external resources such as DTDs referenced by the input are not
            ' fetched while it loads.
            ModifiedConfirmationXmlDoc.XmlResolver = Nothing
            ModifiedConfirmationXmlDoc.LoadXml(ConfirmationXml)
            globalAssignmentId = assign_id
            ' Single quotes are doubled in each argument so that each one stays a single quoted
            ' literal in the command text.
            strMappingQuery = "usp_EAI_Select_Outbound_Confirmation '" + Replace(Sender, "'", "''") + "' , '" + Replace(Schema_Type, "'", "''") + "','" + Replace(outboundPathName, "'", "''") + "'" ' passing InBound Sender to get the Mapping XML
            ds_Mapping = dbCalls.funReturnDataSet(strMappingQuery)

            Try
                ' The node text is converted to Integer, so "042" becomes 42 and the command is
                ' "getbranch 42"; a missing node or non-numeric text throws, and the catch leaves
                ' globalDataset Nothing.
                branchCode = ModifiedConfirmationXmlDoc.SelectSingleNode("//confirmation/branch/branch_code").InnerText
                sqlcmd = "getbranch " & Convert.ToString(branchCode)
                globalDataset = dbCalls.funReturnDataSet(sqlcmd)
                ' An empty result becomes Nothing, so dataset rules see the same state as when the
                ' lookup failed.
                If (globalDataset.Tables(0).Rows.Count = 0) Then
                    globalDataset = Nothing
                End If
            Catch ex As Exception
                globalDataset = Nothing
            End Try
            ' Without mapping data nothing is built here, and the pruning pass below throws into
            ' its own catch.
            If Not ds_Mapping Is Nothing Then
                ' SiblingEle is the placeholder root. Top-level elements are appended to it, and
                ' it is attached to the document when needed, because the tag-name lookups below
                ' only see nodes already in the document.
                Dim SiblingEle As XmlElement = ConfirmationXmlDoc.CreateElement("DispositionStRq")
                For Each row In ds_Mapping.Tables(0).Rows
                    XPath = row("process_name").ToString()
                    SiblingValue = row("process_value").ToString()
                    ' An SP* path text names two target paths that both receive the same rule's
                    ' value. FunctionToCheckNodeValue returns them joined by "$": "SP*,a/b,x,c/d"
                    ' gives "a/b$c/d" from fields 1 and 3.
                    If XPath.Contains("SP*") Then
                        SiblingPath = FunctionToCheckNodeValue(XPath, 3)
                        SiblingPathCount = 2
                    Else
                        SiblingPath = ""
                        ' Nothing passed for the Integer argument means 0, so prefixed text such
                        ' as "XX*,a/b" yields "a/b", and text without a prefix yields its first
                        ' comma field.
                        XPath = FunctionToCheckNodeValue(XPath, Nothing)
                        SiblingPathCount = 1
                    End If
                    For SiblingPathNumber = 1 To SiblingPathCount
                        If row("process_name").ToString().Contains("SP*") Then
                            ' Pass 1 takes the first path and pass 2 the second; the raw row text
                            ' is checked because XPath is overwritten on each pass.
                            XPath = SiblingPath.Split("$")(SiblingPathNumber - 1) 'get the Xpath from multiple paths
                        End If
                        SiblingSplit = XPath.Split("/").Length
                        ' A one-segment path with an ordinary rule becomes a direct child of the
                        ' root carrying the rule's value. The inner loop then does nothing for it,
                        ' since there is no next segment and it matches none of the special names.
                        If (SiblingSplit = 1 And XPath <> "RootNode" And XPath <> "RootNodeAttribute" And XPath <> "version" And Not (SiblingValue.StartsWith("AT*"))) Then
                            ChildEl = ConfirmationXmlDoc.CreateElement(XPath)
                            ChildEl.InnerText = FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue) 'update the node value
                            SiblingEle.AppendChild(ChildEl)
                        ElseIf (XPath = "RootNode") Then
                            dispositionvalue = SiblingValue
                        ElseIf (SiblingValue.StartsWith("AT*") And SiblingSplit = 1) Then
                            Try
                                Dim infonode As XmlNode = ConfirmationXmlDoc.SelectSingleNode("//" & XPath)
                                If (Not (infonode Is Nothing)) Then
                                    ChildEl = CType(ConfirmationXmlDoc.SelectSingleNode("//" & XPath), XmlElement)
                                Else
                                    ChildEl = ConfirmationXmlDoc.CreateElement(XPath)
                                End If
                            Catch ex As Exception
                                log.LogInfo("TransformVendorConfirmationXml ~ " + Sender + " - " + assign_id + "AT*0")
                            End Try
                        End If
                        ' Walks the path as parent/child pairs: "a/b/c" gives a→b and b→c, and
                        ' only the leaf c receives the value. Each pair adds the child under an
                        ' existing parent element of that name, or first creates the parent under
                        ' the root when none exists.
                        For Child = 0 To SiblingSplit - 1
                            ParentName = XPath.Split("/")(Child)
                            NextChild = Child + 1
                            If (NextChild <= (SiblingSplit - 1)) And XPath <> "version" Then
                                ChildName = XPath.Split("/")(NextChild)
                                If (ConfirmationXmlDoc.GetElementsByTagName(ParentName).Count <> 0) Then 'CHECK IF NODE IS PRESENT?
                                    ChildEl = ConfirmationXmlDoc.CreateElement(ChildName)
                                    If (NextChild = SiblingSplit - 1) Then 'CREATE CHILD NODE
                                        If (Not SiblingValue.StartsWith("AT*")) Then
                                            ' For SP* rows the leaf's name is passed as the third
                                            ' argument, which makes FunctionToChooseFunction use
                                            ' ReturnSplitNode for every rule whose prefix it
                                            ' checks after MF*.
                                            If (SiblingPath.Contains("$")) Then
                                                ChildEl.InnerText = FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue, ChildEl.Name) 'update the node value
                                            Else
                                                ChildEl.InnerText = FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue) 'update the node value
                                            End If
                                        ElseIf (SiblingValue.StartsWith("AT*")) Then
                                            Try
                                                Dim mulChildArray As String() = { _
                                                    "||"
                                                }
                                                Dim SiblingValue1 As String() = SiblingValue.Split(mulChildArray, StringSplitOptions.None)
                                                ' An AT* rule reads "AT*,name||rule": the second
                                                ' comma field of the text before "||" is the
                                                ' attribute name, and FunctionToChooseFunction
                                                ' evaluates the part after "||" for the value.
                                                Dim attr As XmlAttribute = ChildEl.OwnerDocument.CreateAttribute(SiblingValue1(0).Split(",")(1))
                                                attr.Value = (FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue))
                                                ' The attribute goes on the first node matching the
                                                ' whole path when one exists; otherwise it goes on
                                                ' the new leaf, which is attached below.
                                                If Not (ConfirmationXmlDoc.SelectSingleNode("//" & XPath) Is Nothing) Then
                                                    ConfirmationXmlDoc.SelectSingleNode("//" & XPath).Attributes.Append(attr)
                                                Else
                                                    ChildEl.Attributes.Append(attr)
                                                End If
                                            Catch ex As Exception
                                                log.LogInfo("TransformVendorConfirmationXml ~ " + Sender + " - " + assign_id + "AT*1")
                                            End Try
                                        End If
                                    End If
                                    ' The child is appended under the last parent of that name
                                    ' when no element with the child's name exists anywhere yet;
                                    ' SC* rules always append, which lets them produce repeated
                                    ' elements.
                                    If (ConfirmationXmlDoc.GetElementsByTagName(ChildEl.Name).Count = 0) Or SiblingValue.StartsWith("SC*") Then
                                        If ConfirmationXmlDoc.GetElementsByTagName(ParentName).Count > 0 Then
                                            ConfirmationXmlDoc.GetElementsByTagName(ParentName).Item(ConfirmationXmlDoc.GetElementsByTagName(ParentName).Count - 1).AppendChild(ChildEl)
                                        End If
                                    ElseIf (ConfirmationXmlDoc.GetElementsByTagName(ChildEl.Name).Count > 0) Then
                                        ' When the child's name already exists, only the last
                                        ' parent can receive it, and only if that parent's
                                        ' OuterXml text does not contain the name; earlier parents
                                        ' are passed over.
                                        For notagcount = 1 To (ConfirmationXmlDoc.GetElementsByTagName(ParentName).Count)
                                            Try
                                                If ConfirmationXmlDoc.GetElementsByTagName(ParentName).Item(notagcount - 1).OuterXml.Contains(ChildEl.Name) Then
                                                ElseIf Not ConfirmationXmlDoc.GetElementsByTagName(ParentName).Item(notagcount - 1).OuterXml.Contains(ChildEl.Name) And notagcount = ConfirmationXmlDoc.GetElementsByTagName(ParentName).Count Then
                                                    ConfirmationXmlDoc.GetElementsByTagName(ParentName).Item(notagcount - 1).AppendChild(ChildEl)
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        Next
                                    End If
                                Else
                                    ' The parent is missing, so it is created under the root, and
                                    ' the root is attached so the tag-name check below finds it;
                                    ' first path segments become top-level elements here.
                                    ChildEl = ConfirmationXmlDoc.CreateElement(ParentName)
                                    SiblingEle.AppendChild(ChildEl)
                                    ConfirmationXmlDoc.AppendChild(SiblingEle)
                                    If (Not (ConfirmationXmlDoc.GetElementsByTagName(ParentName).Count = 0)) Then 'CHECK IF NODE IS PRESENT?
                                        ChildEl = ConfirmationXmlDoc.CreateElement(ChildName)
                                        If (NextChild = SiblingSplit - 1) Then 'CREATE CHILD NODE
                                            If (Not (SiblingValue.StartsWith("AT*"))) Then
                                                If (SiblingPath.Contains("$")) Then
                                                    ChildEl.InnerText = FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue, ChildEl.Name) 'update the node value
                                                Else
                                                    ChildEl.InnerText = FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue) 'update the node value
                                                End If
                                            ElseIf (SiblingValue.StartsWith("AT*")) Then
                                                Try
                                                    Dim mulChildArray As String() = {
                                                        "||"
                                                    }
                                                    Dim SiblingValue1 As String() = SiblingValue.Split(mulChildArray, StringSplitOptions.None)
                                                    Dim attr As XmlAttribute = ChildEl.OwnerDocument.CreateAttribute(SiblingValue1(0).Split(",")(1))
                                                    attr.Value = (FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue))
                                                    If Not (ConfirmationXmlDoc.SelectSingleNode("//" & XPath) Is Nothing) Then
                                                        ConfirmationXmlDoc.SelectSingleNode("//" & XPath).Attributes.Append(attr)
                                                    Else
                                                        ChildEl.Attributes.Append(attr)
                                                    End If
                                                Catch ex As Exception
                                                    log.LogInfo("TransformVendorConfirmationXml ~ " + Sender + " - " + assign_id + "AT*2")
                                                End Try
                                            End If
                                        End If
                                        ' In this branch the child goes under the first parent of
                                        ' that name, unlike the branch above, which uses the last.
                                        ConfirmationXmlDoc.GetElementsByTagName(ParentName).Item(0).AppendChild(ChildEl)
                                    End If
                                End If
                            Else
                                ' A "version" row sets an attribute of that name on the document's
                                ' first child to the row value as written, without evaluating it.
                                ' The root must already be attached by an earlier row; otherwise
                                ' the lookup throws and the whole call returns Nothing.
                                If (XPath = "version") Then
                                    Dim xv As XmlAttribute = ConfirmationXmlDoc.ChildNodes(0).OwnerDocument.CreateAttribute("version")
                                    xv.Value = SiblingValue
                                    ConfirmationXmlDoc.ChildNodes(0).Attributes.Append(xv)
                                ElseIf (XPath = "RootNodeAttribute") Then 'Added For Adding Attribute 12-27-2010
                                    Dim RootAttibute As String() = {
                                        "|||"
                                    }
                                    Dim SiblingValue1() As String
                                    ' A RootNodeAttribute value reads "name|||rule":
                                    ' "lang|||CS*,en" adds attribute lang to the root, valued by
                                    ' evaluating "CS*,en". The root must already be attached, as
                                    ' for version.
                                    ReDim SiblingValue1(SiblingValue.Split(RootAttibute, StringSplitOptions.None).Length - 1)
                                    For i = 0 To SiblingValue.Split(RootAttibute, StringSplitOptions.None).Length - 1
                                        SiblingValue1(i) = SiblingValue.Split(RootAttibute, StringSplitOptions.None)(i)
                                    Next
                                    Dim xv As XmlAttribute = ConfirmationXmlDoc.ChildNodes(0).OwnerDocument.CreateAttribute(SiblingValue1(0))
                                    xv.Value = (FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue1(1)))
                                    ConfirmationXmlDoc.ChildNodes(0).Attributes.Append(xv)
                                ElseIf (SiblingValue.StartsWith("AT*") And SiblingSplit = 1) Then
                                    Try
                                        Dim mulChildArray As String() = {
                                            "||"
                                        }
                                        Dim SiblingValue1 As String() = SiblingValue.Split(mulChildArray, StringSplitOptions.None)
                                        ' A one-segment attribute rule puts the attribute on the
                                        ' ChildEl chosen earlier, then attaches that element to
                                        ' the root and the root to the document.
                                        Dim attr As XmlAttribute = ChildEl.OwnerDocument.CreateAttribute(SiblingValue1(0).Split(",")(1))
                                        attr.Value = (FunctionToChooseFunction(ModifiedConfirmationXmlDoc, SiblingValue))
                                        ChildEl.Attributes.Append(attr)
                                        SiblingEle.AppendChild(ChildEl)
                                        ConfirmationXmlDoc.AppendChild(SiblingEle)
                                    Catch ex As Exception
                                        log.LogInfo("TransformVendorConfirmationXml ~ " + Sender + " - " + assign_id + "AT*3")
                                    End Try
                                End If
                            End If
                        Next
                    Next
                Next
                ' Attaching once more covers mappings whose rows never attach the root inside the
                ' loop; appending a node that is already in place just puts it back in the same
                ' position.
                ConfirmationXmlDoc.AppendChild(SiblingEle)
                Try
                    ' An empty error element removes the whole transactionError element. An error
                    ' with text gets a type attribute of "T" when its text starts with "T" and "B"
                    ' otherwise, so "Timeout" gives T. With no error element the lookup throws and
                    ' the catch leaves the document unchanged.
                    If (ConfirmationXmlDoc.SelectSingleNode("//error").InnerText = "") Then 'REMOVE ERROR TAG
                        Dim delerror As XmlNode
                        delerror = ConfirmationXmlDoc.SelectSingleNode("//transactionError")
                        delerror.ParentNode.RemoveChild(delerror)
                    Else
                        Dim Delerror As XmlNode
                        Delerror = ConfirmationXmlDoc.SelectSingleNode("//error")
                        Dim typeattr As XmlAttribute = Delerror.OwnerDocument.CreateAttribute("type")
                        If (ConfirmationXmlDoc.SelectSingleNode("//error").InnerText.StartsWith("T")) Then
                            typeattr.Value = "T"
                        Else
                            typeattr.Value = "B"
                        End If
                        Delerror.Attributes.Append(typeattr)
                    End If
                Catch ex As Exception
                End Try
            End If
            Try
                ' A second pass over the same rows prunes empty nodes. It uses process_name as
                ' written, so it acts only when that text is itself a usable path; for other rows
                ' the query throws and the row is skipped.
                For Each row In ds_Mapping.Tables(0).Rows
                    XPath = row("process_name").ToString()
                    SiblingValue = row("process_value").ToString()
                    Try
                        ' Rows with DL* or DC* rules, or an _RPTND path, are checked; if the first
                        ' matching node has no text, it is removed.
                        If SiblingValue.StartsWith("DL*") Or XPath.Contains("_RPTND") Or SiblingValue.StartsWith("DC*") Then
                            If (ConfirmationXmlDoc.SelectNodes("//" & XPath).Item(0).InnerText = "") Then
                                Dim nextdecnode As XmlNode
                                nextdecnode = ConfirmationXmlDoc.SelectSingleNode("//" & XPath)
                                nextdecnode.ParentNode.RemoveChild(nextdecnode)
                                ' ParentPath drops the last segment. For "a/b/c", the length 5
                                ' minus 1 for "c" minus 1 for the slash gives index 3, leaving
                                ' "a/b". A one-segment path gives index -1, which throws, so only
                                ' the node itself is removed.
                                Dim ParentPath = XPath.Remove((XPath.Length) - (XPath.Split("/")(XPath.Split("/").Length - 1).Length) - 1)
                                ' The parent is removed too when it is left empty, and always for
                                ' _RPTND paths and DC* rules.
                                If (ConfirmationXmlDoc.SelectNodes("//" & ParentPath).Item(0).InnerXml = "" Or XPath.Contains("_RPTND") Or SiblingValue.StartsWith("DC*")) Then
                                    Dim nextdecprnode As XmlNode
                                    nextdecprnode = ConfirmationXmlDoc.SelectSingleNode("//" & ParentPath)
                                    nextdecprnode.ParentNode.RemoveChild(nextdecprnode)
                                End If

                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next ' remove empty nodes
            Catch ex As Exception
            End Try
            Try
                Dim stremptynodes As String
                stremptynodes = String.Empty
                stremptynodes = ConfigurationManager.AppSettings.Item("RemoveNodes_Sender_Assignment_Confirmation").ToString()
                ' A sender matches when its upper-cased name occurs anywhere in the setting, and
                ' only for the OUT direction, compared without case. A missing setting throws;
                ' that is logged, and the document is left as is.
                If ((stremptynodes.Contains(UCase(Sender))) And (UCase(outboundPathName) = "OUT")) Then
                    Dim Arguments As New System.Xml.Xsl.XsltArgumentList
                    Dim xslt As New System.Xml.Xsl.XslTransform
                    Dim strTrim As String
                    ' The stylesheet copies a node only when its string value is not empty or it
                    ' has an attribute with a non-empty value; a node failing this is dropped with
                    ' everything under it.
                    strTrim = "<?xml version=""1.0"" encoding=""utf-8""?><xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" &
                                    "  <xsl:template match=""@*|node()"">" &
                                    "    <xsl:if test="". != '' or ./@* != ''"">" &
                                    "      <xsl:copy>" &
                                    "        <xsl:apply-templates select=""@*|node()""/>" &
                                    "      </xsl:copy>" &
                                    "    </xsl:if>" &
                                    "  </xsl:template>" &
                                    "</xsl:stylesheet>"
                    Dim ms As New MemoryStream
                    Dim sw As New StreamWriter(ms)
                    sw.Write(strTrim)
                    sw.Flush()
                    ' The stream is rewound to position 0 so the reader parses the stylesheet from
                    ' its start.
                    ms.Position = 0
                    Dim reader As XmlTextReader = New XmlTextReader(ms)
                    xslt.Load(reader)
                    Dim sWriter As New StringWriter
                    xslt.Transform(ConfirmationXmlDoc, Arguments, sWriter, Nothing)
                    ' A StringWriter's output declares utf-16; the declaration is rewritten to
                    ' UTF-8 before the result replaces the document's content.
                    ConfirmationXmlDoc.InnerXml = sWriter.ToString.Replace("utf-16", "UTF-8")
                End If
            Catch ex As Exception
                log.LogInfo("Remove empty nodes xslt " + Sender + " - " + assign_id + " -" + ex.Message + " " + ex.StackTrace)
            End Try

            Dim rptNoint As Integer = 0
            Dim rptNostr As String
            Try
                ' The _RPTND suffix keeps repeated element names distinct while building, since
                ' the lookups above go by tag name. Here it is stripped from the tag names:
                ' "x_RPTND1" becomes "x" in start, end and empty-element tags, with or without
                ' attributes. Numbers are tried from 1 upward until no _RPTND text remains.
                While ConfirmationXmlDoc.InnerXml.Contains("_RPTND")
                    rptNoint = rptNoint + 1
                    rptNostr = "(?<=</?[^\s/<>]*)_RPTND" & rptNoint & "(?=[\s/>])"
                    If (RegularExpressions.Regex.IsMatch(ConfirmationXmlDoc.InnerXml, rptNostr)) Then
                        ConfirmationXmlDoc.InnerXml = RegularExpressions.Regex.Replace(ConfirmationXmlDoc.InnerXml, rptNostr, "")
                    End If
                End While
                ' dispositionvalue stays Nothing when no RootNode row exists, and VB compares
                ' Nothing as equal to "", so the placeholder name is kept. The replace works on
                ' plain text, renaming the root's start and end tags and any other occurrence of
                ' the word.
                If (Not (dispositionvalue = "")) Then
                    Return ConfirmationXmlDoc.InnerXml.Replace("DispositionStRq", dispositionvalue)
                Else
                    Return ConfirmationXmlDoc.InnerXml
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Turns a row's path text into a usable path by splitting it on commas. Text whose third
    ''' character is "*" counts as prefixed and returns field 1, except SP* text, which returns
    ''' fields 1 and strCT joined by "$". Other text returns field strCT. Empty text comes back
    ''' unchanged and "BL*" gives "". Text shorter than three characters, or an index past the last
    ''' field, throws inside the Try and gives "".
    ''' </summary>
    Private Function FunctionToCheckNodeValue(ByRef xPath As String, Optional ByVal strCT As Integer = 0)
        Dim FunctionCheckNodeReturnValue As Object = String.Empty
        Try
            If (xPath <> "" And xPath <> "BL*") Then
                Dim CleanPAth() As String
                Dim DASHCnt = xPath.Split(",").Length
                ReDim CleanPAth(DASHCnt - 1)
                For i = 0 To DASHCnt - 1
                    CleanPAth(i) = xPath.Split(",")(i)
                Next
                If (xPath.Substring(2, 1) = "*" And xPath.Contains("SP*") = False) Then
                    FunctionCheckNodeReturnValue = CleanPAth(1)
                ElseIf (xPath.Contains("SP*") = True) Then
                    FunctionCheckNodeReturnValue = CleanPAth(1) + "$" + CleanPAth(strCT)
                Else
                    FunctionCheckNodeReturnValue = CleanPAth(strCT)
                End If
            ElseIf (xPath = "BL*") Then
                FunctionCheckNodeReturnValue = String.Empty
            Else
                FunctionCheckNodeReturnValue = xPath
            End If
        Catch ex As Exception
        End Try
        Return FunctionCheckNodeReturnValue
    End Function
    ''' <summary>
    ''' Evaluates a value rule against xDOC. The prefix picks a Mapper handler, or a recursive call
    ''' into this method, and the first matching prefix in the chain wins. A handler exception
    ''' leaves the result as String.Empty.
    ''' </summary>
    Private Function FunctionToChooseFunction(ByRef xDOC As XmlDocument, ByRef xPath As String, Optional ByVal xVal As String = "")
        Dim returnValue As Object = String.Empty
        Dim objMapper As New Mapper
        Try
            If (xPath.StartsWith("BL*")) Then
                returnValue = String.Empty
            ElseIf (xPath.StartsWith("IF*")) Then
                returnValue = objMapper.ReturnIfNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("TR*")) Then
                returnValue = objMapper.ReturnAssignedNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("CT*")) Then
                returnValue = objMapper.ReturnConcatenatedNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("AN*")) Then
                returnValue = objMapper.ReturnConcatenatedNodeNew(xPath)
            ElseIf (xPath.StartsWith("CS*")) Then
                returnValue = objMapper.ReturnConstantNode(xPath)
            ElseIf (xPath.StartsWith("MF*")) Then
                returnValue = objMapper.ReturnMultipleIfNode(xDOC, xPath, 1)
            ElseIf (xVal.Length > 1) Then
                returnValue = objMapper.ReturnSplitNode(xDOC, xPath, xVal)
            ElseIf (xPath.StartsWith("SS*")) Then
                returnValue = objMapper.ReturnSplitSpecificValue(xDOC, xPath)
            ElseIf (xPath.StartsWith("MS*")) Then
                returnValue = objMapper.ReturnMiscellaniousCheck(xDOC, xPath)
            ElseIf (xPath.StartsWith("SC*")) Then
                returnValue = objMapper.ReturnConcatenatedResponses(xDOC, xPath)
                ''WR11374 BEGIN 
            ElseIf (xPath.StartsWith("TB*")) Then
                returnValue = objMapper.ReturnValueFromTable(xDOC, xPath)
                ''END WR11374 ''WR11533 BEGIN
            ElseIf (xPath.StartsWith("CG*")) Then
                returnValue = objMapper.ReturnValueFromConfig(xDOC, xPath)
            ElseIf (xPath.StartsWith("DS*")) Then
                ' DS*, SD*, ZS* and TS* read globalDataset instead of the document, so they depend
                ' on the branch lookup made by TransformVendorConfirmationXml.
                returnValue = objMapper.ReturnValueFromDataset(globalDataset, xPath)
            ElseIf (xPath.StartsWith("SD*")) Then
                returnValue = objMapper.ReturnSplitSpecificValueFromDataset(globalDataset, xPath)
                ''END WR11533
            ElseIf (xPath.StartsWith("FD*")) Then
                returnValue = objMapper.ReturnDateTimeFormat(xDOC, xPath)
            ElseIf (xPath.StartsWith("DL*")) Then
                returnValue = objMapper.ReturnDateTimeFormat(xDOC, xPath)
            ElseIf (xPath.StartsWith("DC*")) Then
                returnValue = objMapper.Returnvalue(xDOC, xPath)
            ElseIf (xPath.StartsWith("AD*")) Then
                returnValue = objMapper.ReturnAddedNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("DB*")) Then
                returnValue = objMapper.ReturnValueFromStoredProcs(xDOC, xPath)
            ElseIf (xPath.StartsWith("TM*")) Then
                returnValue = objMapper.ReturnAssignedTrimNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("ZP*")) Then
                returnValue = objMapper.ReturnZipCode(xDOC, xPath)
            ElseIf (xPath.StartsWith("ZS*")) Then
                returnValue = objMapper.ReturnZipCodeFormated(objMapper.ReturnValueFromDataset(globalDataset, xPath))
            ElseIf (xPath.StartsWith("TS*")) Then
                returnValue = objMapper.ReturnTrimNode(objMapper.ReturnValueFromDataset(globalDataset, xPath), xPath)
            ElseIf (xPath.StartsWith("CC*")) Then
                returnValue = objMapper.ReturnCheckCondition(xDOC, xPath)
            ElseIf (xPath.StartsWith("AB*")) Then
                returnValue = objMapper.ReturnAbsoluteNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("AT*")) Then 'WR10996
                Dim mulChildArray As String() = {
                    "||"
                }
                ' Drops everything up to and including the first "||" and evaluates the rest.
                ' "AT*,id||TR*,x" has 6 characters before "||", so the 13-character text keeps its
                ' last 13 - 8 = 5 characters, "TR*,x".
                Dim rightstr As String = Right(Trim(xPath), (xPath.Length - (xPath.Split(mulChildArray, StringSplitOptions.None)(0).Length + mulChildArray(0).Length)))
                returnValue = FunctionToChooseFunction(xDOC, rightstr)
            ElseIf (xPath.StartsWith("MC*")) Then
                Dim mulChildArray As String() = {
                    "||"
                }
                ' MC* splits on "||", ignores the first part and evaluates each other part, with
                ' empty parts giving "". For "MC*||r1||r2" the values v1 and v2 are joined into
                ' "v1,v2", and that text is evaluated as a rule in its own right.
                Dim TotalSplitCnt = xPath.Split(mulChildArray, StringSplitOptions.None).Length - 1
                Dim CleanPAth(), Transvalue As String
                Dim strpath As New StringBuilder
                ReDim CleanPAth(TotalSplitCnt - 1)
                For i As Integer = 0 To TotalSplitCnt - 1
                    CleanPAth(i) = xPath.Split(mulChildArray, StringSplitOptions.None)(i + 1)
                    If (CleanPAth(i) = "") Then
                        Transvalue = ""
                    Else
                        Transvalue = FunctionToChooseFunction(xDOC, CleanPAth(i))
                        ' Commas inside a value are escaped as &COMMA&, so they do not add fields
                        ' to the joined rule; the check at the end of this method turns them back.
                        If Transvalue.Contains(",") Then
                            Transvalue = Transvalue.Replace(",", "&COMMA&")
                        End If
                    End If
                    strpath.Append(Transvalue)
                    If i < TotalSplitCnt - 1 Then
                        strpath.Append(",")
                    End If
                Next
                returnValue = FunctionToChooseFunction(xDOC, strpath.ToString)
            ElseIf (xPath.StartsWith("DN*")) Then ''WR 153
                ' DN* reads the text of the first node anywhere in the document that matches the
                ' second comma field; a missing node throws, and the result stays empty.
                returnValue = xDOC.SelectSingleNode("//" & xPath.Split(",")(1)).InnerText
            ElseIf (xPath.StartsWith("LA*")) Then
                returnValue = objMapper.ReturnLeaveAlphaNode(xDOC, xPath)
            ElseIf (xPath.StartsWith("MT*")) Then
                returnValue = objMapper.ReturnMathCalculation(xDOC, xPath)
            ElseIf (xPath.StartsWith("CF*")) Then
                returnValue = objMapper.RecursiveClaimNo(xDOC, xPath)
            ElseIf (xPath.StartsWith("AA*")) Then
                returnValue = objMapper.ReturnCocatConstandXMLValue(xDOC, xPath)
            ElseIf (xPath.StartsWith("P#")) Then
                ' P# splits on "#" and ignores the first part. C parts are appended as literal
                ' text without the C; P parts are evaluated without the P and appended after
                ' ",#c#". "P#CCS*,x#PDN*,y" builds "CS*,x,#c#" plus the value of "DN*,y", and that
                ' text is evaluated as a rule. Parts starting with any other letter are dropped.
                Dim mulChildArray As String() = {
                   "#"
               }
                Dim TotalSplitCnt = xPath.Split(mulChildArray, StringSplitOptions.None).Length - 1
                Dim CleanPAth(), Transvalue As String
                Dim strpath As New StringBuilder
                ReDim CleanPAth(TotalSplitCnt - 1)
                For i As Integer = 0 To TotalSplitCnt - 1
                    CleanPAth(i) = xPath.Split(mulChildArray, StringSplitOptions.None)(i + 1)
                    If (CleanPAth(i).StartsWith("C")) Then
                        Transvalue = CleanPAth(i).Substring(1, CleanPAth(i).Length - 1)
                        strpath.Append(Transvalue)
                    ElseIf (CleanPAth(i).StartsWith("P")) Then
                        Transvalue = CleanPAth(i).Substring(1, CleanPAth(i).Length - 1)
                        Transvalue = FunctionToChooseFunction(xDOC, Transvalue)
                        strpath.Append(",#c#" & Transvalue)
                    End If
                Next
                returnValue = FunctionToChooseFunction(xDOC, strpath.ToString)
            Else
                Try
                    ' Text with no known prefix is a path searched anywhere in the document;
                    ' "branch/branch_code" reads the first such node, and a missing node gives "".
                    returnValue = xDOC.SelectSingleNode("//" & xPath).InnerText
                Catch ex As Exception
                    returnValue = String.Empty
                End Try
            End If
        Catch ex As Exception

        End Try
        ' Any &COMMA& left by the MC* escaping becomes a comma again in the value handed back to
        ' the caller.
        If (returnValue.ToString.Contains("&COMMA&")) Then
            returnValue = returnValue.ToString.Replace("&COMMA&", ",")
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Asks usp_EAI_CheckForSalvageResponse about this sender, XML text and direction, and returns
    ''' iFlag from the first row. The whole XML is placed in the command text with its quotes
    ''' doubled. With no rows, or on failure, the result is whatever Flag held before, which is
    ''' False on a new instance.
    ''' </summary>
    Public Function CheckForSalvageResponse(ByVal sender As String, ByVal XMLString As String, ByVal BoundType As String)
        Dim dbCallObj As EAI_Utils.clsDBcalls
        Try

            Dim ds As DataSet
            Dim strQry, strConAPS As String
            dbCallObj = New EAI_Utils.clsDBcalls
            strConAPS = ConfigurationManager.ConnectionStrings("ConDB_APS").ToString()

            strQry = "usp_EAI_CheckForSalvageResponse '" & Replace(sender, "'", "''") & "', '" & Replace(XMLString, "'", "''") & "','" & Replace(BoundType, "'", "''") & "'"
            ds = dbCallObj.funReturnDataSet(strConAPS, strQry)


            ' Comparing with Nothing compares with 0 here, so this means at least one row.
            If (ds.Tables(0).Rows.Count > Nothing) Then
                Flag = ds.Tables(0).Rows(0).Item("iFlag")
            End If


        Catch ex As Exception
        Finally
            dbCallObj = Nothing
        End Try
        Return Flag
    End Function
#End Region

    ''' <summary>
    ''' Maps an input document into a new document with root SALVAGE. Here process_value holds the
    ''' output path and process_name holds the rule, the reverse of the confirmation mapping.
    ''' Returns the output markup, or Nothing if loading, the mapping query or a one-segment row
    ''' throws.
    ''' </summary>
    Public Function TransformXMLFile(ByVal strInputXml As String, ByVal sender As String, ByVal action As String, ByVal schema_type As String)
        Dim dbCalls As EAI_Utils.clsDBcalls
        Try
            Dim dsMapping As DataSet
            Dim strConAPS, strQuery As String
            dbCalls = New EAI_Utils.clsDBcalls
            strConAPS = ConfigurationManager.ConnectionStrings("ConDB_APS").ToString()
            Dim InputXmlDocument As New XmlDocument
            InputXmlDocument.XmlResolver = Nothing
            InputXmlDocument.LoadXml(strInputXml)
            strQuery = "usp_EAI_GetTransformationMapping '" + Replace(sender, "'", "''") + "', '" + Replace(schema_type, "'", "''") + "', '" + Replace(action, "'", "''") + "'"
            dsMapping = dbCalls.funReturnDataSet(strConAPS, strQuery)
            Dim OutputXmlDocument As New XmlDocument
            globalSender = sender
            If Not dsMapping Is Nothing Then
                Dim SiblingEle = OutputXmlDocument.CreateElement("SALVAGE")
                Dim ChildEl As XmlElement
                Dim SiblingSplit As Integer
                For Each row As DataRow In dsMapping.Tables(0).Rows
                    SiblingSplit = row("process_value").ToString().Split("/").Length
                    ' For a path with slashes, each intermediate segment is created only when no
                    ' element of that name exists yet, and always directly under SALVAGE. So
                    ' "a/b/c" makes a and b siblings under the root, with c placed under b.
                    If SiblingSplit > 1 Then
                        For Child = 0 To SiblingSplit - 1
                            If Child <> SiblingSplit - 1 Then
                                If (OutputXmlDocument.GetElementsByTagName(row("process_value").ToString().Split("/")(Child)).Count = 0) Then
                                    ChildEl = OutputXmlDocument.CreateElement(row("process_value").ToString().Split("/")(Child))
                                    SiblingEle.AppendChild(ChildEl)
                                    ' The root is attached at once so the tag-name check sees the
                                    ' new element when handling the next segment and the next row.
                                    OutputXmlDocument.AppendChild(SiblingEle)
                                End If
                            Else
                                ' A failure while building or placing the leaf is swallowed, so
                                ' only that leaf is lost.
                                Try
                                    ChildEl = OutputXmlDocument.CreateElement(row("process_value").ToString().Split("/")(Child))
                                    ChildEl.InnerText = FunctionToChooseFunction(InputXmlDocument, row("process_name").ToString())
                                    ' The leaf goes to the one occurrence of the previous segment,
                                    ' created above.
                                    OutputXmlDocument.GetElementsByTagName((row("process_value").ToString.Split("/")(Child - 1))).Item(0).AppendChild(ChildEl)
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    Else
                        ' A one-segment output path becomes a direct child of SALVAGE. The root is
                        ' attached after the loop, so for mappings with only such rows, that final
                        ' append is what puts it in the document.
                        ChildEl = OutputXmlDocument.CreateElement(row("process_value").ToString())
                        ChildEl.InnerText = FunctionToChooseFunction(InputXmlDocument, row("process_name").ToString)
                        SiblingEle.AppendChild(ChildEl)
                    End If
                Next
                OutputXmlDocument.AppendChild(SiblingEle)
            End If
            ' Without mapping data the output document stays empty and its InnerXml is "".
            Return OutputXmlDocument.InnerXml
        Catch ex As Exception
        Finally
            dbCalls = Nothing
        End Try
    End Function
End Class
