' Stand-in for the SCVMM server behind PowerShell remoting: answers the VMM commands from the XML inventory named by SCVMM_INVENTORY.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Text

Namespace System.Management.Automation

    ''' <summary>
    ''' The inventory file holds one root element (ComputerName, optional UserName and Password) with
    ''' VM, Template, VMHost, LibraryServer, LibraryShare, VirtualNetwork, LogicalNetwork, VMNetwork,
    ''' OperatingSystem, RunAsAccount and Job elements. Attributes are the properties; a child element
    ''' is a collection property whose children are its items. Answered: the Get-SC* commands of
    ''' these kinds (-All, -ID, -Name, -VMHost), the power commands of a VM (they change its Status,
    ''' record a finished Job, -JobVariable, and save the file), Read-SCVirtualMachine, Select-Object
    ''' (also @{Name=..; Expression={$_.A.B}}), Sort-Object, Out-Null, Import-Module, Get-SCVMMServer
    ''' and $variables; any other command fails as not recognized.
    ''' </summary>
    Friend NotInheritable Class VmmServer
        Public Const InventoryVariable As String = "SCVMM_INVENTORY"
        Private Shared ReadOnly s_Documents As New Dictionary(Of String, XDocument)(StringComparer.OrdinalIgnoreCase)

        Private ReadOnly m_Path As String
        Private ReadOnly m_Doc As XDocument
        Private ReadOnly m_UserName As String

        ' Object kinds of the Get cmdlets.
        Private Shared ReadOnly s_GetCmdlets As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Get-SCVirtualMachine", "VM"}, {"Get-SCVMTemplate", "Template"}, {"Get-SCVMHost", "VMHost"},
            {"Get-SCJob", "Job"}, {"Get-SCLibraryServer", "LibraryServer"}, {"Get-SCLibraryShare", "LibraryShare"},
            {"Get-SCVirtualNetwork", "VirtualNetwork"}, {"Get-SCLogicalNetwork", "LogicalNetwork"}, {"Get-SCVMNetwork", "VMNetwork"},
            {"Get-SCOperatingSystem", "OperatingSystem"}, {"Get-SCRunAsAccount", "RunAsAccount"}}

        ' Power cmdlets: the states they start from, the state they reach and the job name.
        Private Shared ReadOnly s_PowerCmdlets As New Dictionary(Of String, Tuple(Of String(), String, String))(StringComparer.OrdinalIgnoreCase) From {
            {"Start-SCVirtualMachine", Tuple.Create({"PowerOff", "Saved"}, "Running", "Start virtual machine")},
            {"Stop-SCVirtualMachine", Tuple.Create({"Running", "Paused"}, "PowerOff", "Stop virtual machine")},
            {"Suspend-SCVirtualMachine", Tuple.Create({"Running"}, "Paused", "Pause virtual machine")},
            {"Resume-SCVirtualMachine", Tuple.Create({"Paused"}, "Running", "Resume virtual machine")},
            {"Reset-SCVirtualMachine", Tuple.Create({"Running"}, "Running", "Reset virtual machine")},
            {"SaveState-SCVirtualMachine", Tuple.Create({"Running"}, "Saved", "Save state of virtual machine")},
            {"DiscardSavedState-SCVirtualMachine", Tuple.Create({"Saved"}, "PowerOff", "Discard saved state of virtual machine")}}

        ''' <summary>
        ''' RunAsynchronously and Shutdown are taken as switches and then ignored, so every power
        ''' command finishes before Execute returns, whereas in SCVMM an asynchronous call returns
        ''' while its job still runs.
        ''' </summary>
        Private Shared ReadOnly s_Switches As New HashSet(Of String)({"All", "RunAsynchronously", "Shutdown"}, StringComparer.OrdinalIgnoreCase)

        Private Sub New(path As String, doc As XDocument, userName As String)
            m_Path = path
            m_Doc = doc
            m_UserName = userName
        End Sub

        ''' <summary>Opens the inventory; another computer name or other credentials are refused.</summary>
        Public Shared Function Connect(computerName As String, credential As PSCredential) As VmmServer
            Dim path = Environment.GetEnvironmentVariable(InventoryVariable)
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then
                Throw New RuntimeException(String.Format("Connecting to remote server {0} failed: the server cannot be reached ({1} names no inventory file).", computerName, InventoryVariable))
            End If
            Dim doc As XDocument = Nothing
            SyncLock s_Documents
                path = IO.Path.GetFullPath(path)
                If Not s_Documents.TryGetValue(path, doc) Then
                    doc = XDocument.Load(path)
                    s_Documents(path) = doc
                End If
            End SyncLock
            Dim root = doc.Root
            If Not String.Equals(CStr(root.Attribute("ComputerName")), computerName, StringComparison.OrdinalIgnoreCase) Then
                Throw New RuntimeException(String.Format("Connecting to remote server {0} failed: the server name cannot be resolved.", computerName))
            End If
            Dim user = If(credential Is Nothing, Nothing, credential.UserName)
            If root.Attribute("UserName") IsNot Nothing AndAlso (credential Is Nothing OrElse
                    Not String.Equals(CStr(root.Attribute("UserName")), user, StringComparison.OrdinalIgnoreCase) OrElse
                    CStr(root.Attribute("Password")) <> credential.GetClearPassword()) Then
                Throw New RuntimeException(String.Format("Connecting to remote server {0} failed: Access is denied.", computerName))
            End If
            Return New VmmServer(path, doc, user)
        End Function

        ''' <summary>Runs a script: statements split by new lines and ';', each a pipeline with an optional $variable = in front.</summary>
        Public Function Execute(script As String, variables As Dictionary(Of String, Object)) As Collection(Of PSObject)
            Dim output As New Collection(Of PSObject)
            SyncLock m_Doc
                ' Statements are cut at every top-level line break, so a pipeline continued on the
                ' next line after a trailing '|' becomes two statements here, while real
                ' PowerShell reads it as one.
                For Each statement In SplitTopLevel(script, {ControlChars.Cr, ControlChars.Lf, ";"c})
                    Dim assignTo As String = Nothing
                    Dim text = statement
                    Dim eq = FindTopLevel(text, "="c)
                    If text.StartsWith("$") AndAlso eq > 0 AndAlso text.Substring(1, eq - 1).Trim().All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c) Then
                        assignTo = text.Substring(1, eq - 1).Trim()
                        text = text.Substring(eq + 1).Trim()
                    End If
                    Dim objects = RunPipeline(text, variables)
                    If assignTo IsNot Nothing Then
                        ' Several objects are stored as one PSObject over an ArrayList, where real
                        ' PowerShell assigns an object array.
                        variables(assignTo) = If(objects.Count = 1, CObj(objects(0)), If(objects.Count = 0, Nothing, New PSObject(New ArrayList(objects))))
                    Else
                        For Each o In objects
                            output.Add(o)
                        Next
                    End If
                Next
            End SyncLock
            Return output
        End Function

        Private Function RunPipeline(text As String, variables As Dictionary(Of String, Object)) As List(Of PSObject)
            Dim input As New List(Of PSObject)
            Dim first = True
            For Each element In SplitTopLevel(text, {"|"c})
                Dim tokens = SplitTopLevel(element, {" "c, ControlChars.Tab})
                If first AndAlso tokens(0).StartsWith("$") Then
                    input = Flatten(EvaluateValue(element, variables))
                Else
                    input = RunCommand(tokens(0), ParseParameters(tokens, variables), input, variables)
                End If
                first = False
            Next
            Return input
        End Function

        Private Function RunCommand(name As String, params As Dictionary(Of String, Object), input As List(Of PSObject), variables As Dictionary(Of String, Object)) As List(Of PSObject)
            Dim result As New List(Of PSObject)
            Dim kind As String = Nothing
            Dim power As Tuple(Of String(), String, String) = Nothing
            ' Import-Module loads nothing here and never fails, unlike the real cmdlet, which
            ' fails for a module it cannot find.
            If String.Equals(name, "Import-Module", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(name, "Out-Null", StringComparison.OrdinalIgnoreCase) Then
                Return result
            ElseIf String.Equals(name, "Get-SCVMMServer", StringComparison.OrdinalIgnoreCase) Then
                Dim server As New PSObject()
                ' Only Name is set, and no computer name is read; the real Get-SCVMMServer
                ' connects by its ComputerName parameter and returns a server object with many
                ' more properties.
                server.Properties.Add(New PSNoteProperty("Name", CStr(m_Doc.Root.Attribute("ComputerName"))))
                result.Add(server)
            ElseIf s_GetCmdlets.TryGetValue(name, kind) Then
                For Each el In m_Doc.Root.Elements(kind)
                    If (Not params.ContainsKey("ID") OrElse SameId(el, params("ID"))) AndAlso
                       (Not params.ContainsKey("Name") OrElse String.Equals(CStr(el.Attribute("Name")), CStr(params("Name")), StringComparison.OrdinalIgnoreCase)) AndAlso
                       (Not params.ContainsKey("VMHost") OrElse String.Equals(CStr(el.Attribute("VMHost")), CStr(MemberPath(params("VMHost"), "Name")), StringComparison.OrdinalIgnoreCase)) Then
                        result.Add(ToPSObject(el))
                    End If
                Next
            ElseIf String.Equals(name, "Read-SCVirtualMachine", StringComparison.OrdinalIgnoreCase) Then
                result.AddRange(input) ' the inventory is always current
            ElseIf String.Equals(name, "Sort-Object", StringComparison.OrdinalIgnoreCase) Then
                Dim keys = SplitTopLevel(CStr(params("Property")), {","c})
                ' Values are compared as invariant-culture text, so numbers sort by their digits
                ' (10 before 9), and -Descending is not read; real Sort-Object compares numbers as
                ' numbers.
                result.AddRange(input.OrderBy(Function(o) String.Join(ControlChars.NullChar, keys.Select(Function(k) Convert.ToString(MemberPath(o, k), CultureInfo.InvariantCulture))), StringComparer.OrdinalIgnoreCase))
            ElseIf String.Equals(name, "Select-Object", StringComparison.OrdinalIgnoreCase) Then
                Dim props = SplitTopLevel(CStr(If(params.ContainsKey("Property"), params("Property"), DirectCast(params(""), List(Of Object))(0))), {","c})
                For Each obj In input
                    result.Add(SelectProperties(obj, props))
                Next
            ElseIf s_PowerCmdlets.TryGetValue(name, power) Then
                Dim targets = If(params.ContainsKey("VM"), Flatten(params("VM")), input)
                If targets.Count = 0 Then Throw CommandError(name, "Cannot validate argument on parameter 'VM'. The argument is null.", "ParameterArgumentValidationError", ErrorCategory.InvalidArgument)
                For Each vm In targets
                    Dim el = m_Doc.Root.Elements("VM").FirstOrDefault(Function(x) SameId(x, vm.Properties("ID")?.Value))
                    If el Is Nothing Then Throw CommandError(name, "The virtual machine cannot be found.", "VMNotFound", ErrorCategory.ObjectNotFound)
                    Dim status = CStr(el.Attribute("Status"))
                    If Not power.Item1.Contains(status, StringComparer.OrdinalIgnoreCase) Then
                        Throw CommandError(name, String.Format("The virtual machine {0} is in the state {1}, in which {2} cannot run.", CStr(el.Attribute("Name")), status, name), "InvalidVMState", ErrorCategory.InvalidOperation)
                    End If
                    el.SetAttributeValue("Status", power.Item2)
                    el.SetAttributeValue("StatusString", power.Item2)
                    Dim job = AddJob(name, power.Item3, el)
                    If params.ContainsKey("JobVariable") Then variables(CStr(params("JobVariable"))) = ToPSObject(job)
                    result.Add(ToPSObject(el))
                Next
                m_Doc.Save(m_Path)
            Else
                Throw CommandError(name, String.Format("The term '{0}' is not recognized as the name of a cmdlet.", name), "CommandNotFoundException", ErrorCategory.ObjectNotFound)
            End If
            Return result
        End Function

        ''' <summary>Jobs of this stand-in finish at once.</summary>
        Private Function AddJob(cmdlet As String, jobName As String, vm As XElement) As XElement
            Dim now = DateTime.Now.ToString("s", CultureInfo.InvariantCulture)
            Dim job As New XElement("Job",
                New XAttribute("ID", Guid.NewGuid()), New XAttribute("Name", jobName), New XAttribute("CmdletName", cmdlet),
                New XAttribute("Status", "Completed"), New XAttribute("StatusString", "Completed"), New XAttribute("Progress", "100 %"),
                New XAttribute("ProgressValue", 100), New XAttribute("StartTime", now), New XAttribute("EndTime", now),
                New XAttribute("ResultName", CStr(vm.Attribute("Name"))), New XAttribute("ResultObjectID", CStr(vm.Attribute("ID"))),
                New XAttribute("ResultObjectType", "VM"), New XAttribute("TargetObjectID", CStr(vm.Attribute("ID"))),
                New XAttribute("TargetObjectType", "VM"), New XAttribute("Owner", If(m_UserName, "")))
            m_Doc.Root.Add(job)
            Return job
        End Function

        Private Shared Function SameId(el As XElement, id As Object) As Boolean
            Return id IsNot Nothing AndAlso String.Equals(CStr(el.Attribute("ID")), id.ToString(), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function CommandError(cmdlet As String, message As String, errorId As String, category As ErrorCategory) As RemoteException
            Return New RemoteException(message, errorId & "," & cmdlet, category, Nothing)
        End Function

#Region "Objects"

        ''' <summary>Attributes become typed note properties; a child element becomes a collection (PSObject over an ArrayList).</summary>
        Private Shared Function ToPSObject(el As XElement) As PSObject
            Dim obj As New PSObject()
            For Each a In el.Attributes()
                obj.Properties.Add(New PSNoteProperty(a.Name.LocalName, TypedValue(a.Value)))
            Next
            If obj.Properties("ObjectType") Is Nothing Then obj.Properties.Add(New PSNoteProperty("ObjectType", el.Name.LocalName))
            For Each child In el.Elements()
                Dim items As New ArrayList()
                For Each item In child.Elements()
                    If item.HasAttributes OrElse item.HasElements Then items.Add(ToPSObject(item)) Else items.Add(TypedValue(item.Value))
                Next
                obj.Properties.Add(New PSNoteProperty(child.Name.LocalName, New PSObject(items)))
            Next
            Return obj
        End Function

        ''' <summary>A text is a Guid, Boolean, number or time only when it is written in that type's own form.</summary>
        Private Shared Function TypedValue(text As String) As Object
            Dim g As Guid, i As Integer, l As Long, d As DateTime
            If text.Length = 36 AndAlso Guid.TryParseExact(text, "D", g) Then Return g
            If String.Equals(text, "true", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(text, "false", StringComparison.OrdinalIgnoreCase) Then Return False
            If Integer.TryParse(text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, i) AndAlso i.ToString(CultureInfo.InvariantCulture) = text Then Return i
            If Long.TryParse(text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, l) AndAlso l.ToString(CultureInfo.InvariantCulture) = text Then Return l
            If DateTime.TryParseExact(text, "s", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return text
        End Function

        Private Shared Function SelectProperties(obj As PSObject, props As List(Of String)) As PSObject
            Dim result As New PSObject()
            For Each p In props
                Dim name = p
                Dim path = p
                If p.StartsWith("@{") Then
                    Dim entries = SplitTopLevel(p.Substring(2, p.Length - 3), {";"c})
                    name = Unquote(ValueOf(entries, "Name", "Label"))
                    path = ValueOf(entries, "Expression", "E").Trim("{"c, "}"c).Trim()
                    If path.StartsWith("$_.") Then path = path.Substring(3)
                End If
                If result.Properties(name) Is Nothing Then result.Properties.Add(New PSNoteProperty(name, MemberPath(obj, path)))
            Next
            Return result
        End Function

        Private Shared Function ValueOf(entries As List(Of String), ParamArray keys As String()) As String
            For Each entry In entries
                Dim eq = entry.IndexOf("="c)
                If eq > 0 AndAlso keys.Contains(entry.Substring(0, eq).Trim(), StringComparer.OrdinalIgnoreCase) Then Return entry.Substring(eq + 1).Trim()
            Next
            Throw CommandError("Select-Object", "The hash table of a calculated property needs " & keys(0) & ".", "DictionaryKeyMissing", ErrorCategory.InvalidArgument)
        End Function

        ''' <summary>Follows A.B.C; on a collection each member is read from every item (member enumeration).</summary>
        Private Shared Function MemberPath(value As Object, path As String) As Object
            For Each member In path.Split("."c)
                Dim ps = TryCast(value, PSObject)
                If ps Is Nothing Then Return Nothing
                Dim list = TryCast(ps.BaseObject, ArrayList)
                If list IsNot Nothing Then
                    Dim items As New ArrayList()
                    For Each item In list
                        Dim v = MemberPath(item, member)
                        If v IsNot Nothing Then items.Add(v)
                    Next
                    value = If(items.Count = 0, Nothing, If(items.Count = 1, items(0), New PSObject(items)))
                Else
                    Dim prop = ps.Properties(member)
                    value = If(prop Is Nothing, Nothing, prop.Value)
                End If
            Next
            Return value
        End Function

        Private Shared Function Flatten(value As Object) As List(Of PSObject)
            Dim result As New List(Of PSObject)
            Dim ps = TryCast(value, PSObject)
            If ps Is Nothing Then
                If value IsNot Nothing Then result.Add(New PSObject(value))
            ElseIf TypeOf ps.BaseObject Is ArrayList Then
                For Each item In DirectCast(ps.BaseObject, ArrayList)
                    result.AddRange(Flatten(item))
                Next
            Else
                result.Add(ps)
            End If
            Return result
        End Function

#End Region

#Region "Parsing"

        ''' <summary>-Name value pairs and switches; values without a name are kept under "".</summary>
        Private Shared Function ParseParameters(tokens As List(Of String), variables As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
            Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim positional As New List(Of Object)
            Dim i = 1
            While i < tokens.Count
                Dim t = tokens(i)
                If t.Length > 1 AndAlso t(0) = "-"c AndAlso Char.IsLetter(t(1)) Then
                    ' Parameter names must be written in full here, whereas real PowerShell also
                    ' accepts any unambiguous shortened name.
                    Dim pname = t.Substring(1).TrimEnd(":"c)
                    If s_Switches.Contains(pname) OrElse i + 1 >= tokens.Count Then
                        params(pname) = True
                    Else
                        i += 1
                        params(pname) = If(String.Equals(pname, "Property", StringComparison.OrdinalIgnoreCase), tokens(i), EvaluateValue(tokens(i), variables))
                    End If
                Else
                    positional.Add(t)
                End If
                i += 1
            End While
            params("") = positional
            Return params
        End Function

        Private Shared Function EvaluateValue(token As String, variables As Dictionary(Of String, Object)) As Object
            If token.StartsWith("'") OrElse token.StartsWith("""") Then Return Unquote(token)
            If token.StartsWith("$") Then
                Dim parts = token.Substring(1).Split({"."c}, 2)
                Select Case parts(0).ToLowerInvariant()
                    Case "null" : Return Nothing
                    Case "true" : Return True
                    Case "false" : Return False
                End Select
                Dim value As Object = Nothing
                variables.TryGetValue(parts(0), value)
                Return If(parts.Length = 2, MemberPath(value, parts(1)), value)
            End If
            Return TypedValue(token)
        End Function

        Private Shared Function Unquote(token As String) As String
            If token.Length >= 2 AndAlso token(0) = "'"c Then Return token.Substring(1, token.Length - 2).Replace("''", "'")
            ' Double-quoted text is not expanded here: a $variable inside it stays as written,
            ' whereas PowerShell substitutes its value.
            If token.Length >= 2 AndAlso token(0) = """"c Then Return token.Substring(1, token.Length - 2).Replace("`""", """").Replace("""""", """")
            Return token
        End Function

        Private Shared Function FindTopLevel(text As String, c As Char) As Integer
            Dim parts = SplitTopLevel(text, {c}, False)
            Return If(parts.Count > 1, parts(0).Length, -1)
        End Function

        ''' <summary>Splits at the separators outside quotes, braces and parentheses.</summary>
        Private Shared Function SplitTopLevel(text As String, separators As Char(), Optional dropEmpty As Boolean = True) As List(Of String)
            Dim parts As New List(Of String)
            Dim current As New StringBuilder()
            Dim depth = 0
            Dim quote As Char = Nothing
            For Each c In text
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                ElseIf c = "{"c OrElse c = "("c Then
                    depth += 1
                ElseIf c = "}"c OrElse c = ")"c Then
                    depth -= 1
                ElseIf depth = 0 AndAlso separators.Contains(c) Then
                    If current.ToString().Trim().Length > 0 OrElse Not dropEmpty Then parts.Add(If(dropEmpty, current.ToString().Trim(), current.ToString()))
                    current.Clear()
                    Continue For
                End If
                current.Append(c)
            Next
            If quote <> Nothing OrElse depth <> 0 Then Throw CommandError("", "Missing closing quote or bracket in: " & text, "ParseException", ErrorCategory.ParserError)
            If current.ToString().Trim().Length > 0 OrElse Not dropEmpty Then parts.Add(If(dropEmpty, current.ToString().Trim(), current.ToString()))
            Return parts
        End Function

#End Region

    End Class

End Namespace
